/*
 * Finds a company's import files in its configured Pricat directory, stages them in an UNZIP
 * subfolder and decides which of them to import; it also files dealer images under article numbers
 * and writes dealer article and size records. ImportZipDelta reads the INI settings through
 * getUbergabeFirma_INI and getSearchPatternCSVBestand. It then deletes empty files, clears UNZIP,
 * extracts or moves files into it, and fills two caller lists: every staged name, and the subset
 * to import. ImportBilderIArtNr uses getBilderMapping to decide where each image goes, and the two
 * ImportXML_ helpers write custom properties and OR_ARTIK/OR_ARTGR rows under the same rules for
 * H_IARTNR. Each step logs to m_strORProtokoll, and the helpers that work on DBDatei switch its
 * index and restore it afterwards.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.IO;
using TaldeVik;
using System.Xml.Schema;
using HISForm.Tools;
using MiroRo;
using MiroRo.Artikel;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using RestSharp;
using System.Windows.Forms;

namespace WelbeRen
{
    public partial class AI_dorraTorExport : AI_Modell
    {
        /// <summary>
        /// Returns -1 for a missing directory setting, an unknown import type or a failure on the
        /// UNZIP folder, and 0 when no file was found. Otherwise it returns the number of names in
        /// listDateien, which holds every staged file; listDateienImport holds only the names the
        /// caller should import.
        /// </summary>
        public int ImportZipDelta(string strUebergabeFirma, ref List<string> listDateien, ref List<string> listDateienImport)
        {
            // Both lists are emptied first, so on any early return the caller never sees names
            // from an earlier run.
            listDateien.Clear();
            listDateienImport.Clear();
            string strIniDatei = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport(string.Empty, string.Empty);
            string strImportVerzeichnis = string.Empty;
            // The INI keys use the normalised company number, so company "5" reads
            // DORRATOR_IMPORTVERZEICHNIS_FIRMA_05.
            string strUebergabeFirma_INI = getUbergabeFirma_INI(strUebergabeFirma);
            strImportVerzeichnis = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_IMPORTVERZEICHNIS_FIRMA_{0}", strUebergabeFirma_INI), string.Empty, strIniDatei);
            // Without a directory nothing on disk is touched; the run ends with -1.
            if (strImportVerzeichnis.Length < 1)
            {
                DBCode.Write_Prot(string.Format("Es wurde kein Importverzeichnis für Firma {0} gefunden!", strUebergabeFirma), m_strORProtokoll, true);
                return -1;
            }
            // Files are searched only in the Pricat subfolder, and UNZIP below it is the staging
            // area that the caller's file names refer to.
            strImportVerzeichnis = strImportVerzeichnis + @"\Pricat";
            DirectoryInfo oDirInfo = new DirectoryInfo(strImportVerzeichnis);
            DirectoryInfo oDirInfo_UNZIP = new DirectoryInfo(strImportVerzeichnis + @"\UNZIP\");
            List<FileInfo> listFileInfoZip = null;
            List<FileInfo> listFileInfoXML = null;
            List<FileInfo> listFileInfoCSV = null;
            List<FileInfo> listFileInfoUnZip = null;
            // The type defaults to 0 when the key is missing; a non-numeric value makes
            // Convert.ToInt32 throw.
            int iImportTyp = Convert.ToInt32(MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_IMPORTTYP_{0}", strUebergabeFirma_INI), "0", strIniDatei));
            // For type 5, or when reimport data is already held, no file is touched: one empty
            // name goes into each list so the method returns 1 and the caller still runs one
            // import pass.
            if (iImportTyp == 5 || m_oReimportORData != null)
            {
                listDateien.Add(@"");
                listDateienImport.Add(@"");
                return listDateien.Count;
            }
            string strSearchPatternZip;
            string strSearchPatternXML;
            // Only types 3, 4, 6 and 8 get an additional stock CSV pattern; for the rest it is
            // empty and the CSV scan is skipped.
            string strSearchPatternCSV = getSearchPatternCSVBestand(iImportTyp);
            // Each type sets a pattern for archives and one for the data files themselves; types 2
            // and 3 match CSV files through the "XML" pattern, and types 4, 6 and 8 have no
            // archive pattern. Any other type, including one not in the INI switch, ends the run
            // with -1.
            switch (iImportTyp)
            {
                case 0:
                    strSearchPatternZip = @"orExport_*.zip";
                    strSearchPatternXML = @"orExport_*.xml";
                    break;
                case 1:
                    strSearchPatternZip = @"Webshop*.zip";
                    strSearchPatternXML = @"Webshop*.xml";
                    break;
                case 2:
                    strSearchPatternZip = @"eShopExport*.zip";
                    strSearchPatternXML = @"eShopExport*.CSV";
                    break;
                case 3:
                    strSearchPatternZip = @"cyvimex*.zip";
                    strSearchPatternXML = @"cyvimex*.CSV";
                    break;
                case 4:
                    strSearchPatternZip = @"";
                    strSearchPatternXML = @"WS000*.*";
                    break;
                case 6:
                    strSearchPatternZip = @"";
                    strSearchPatternXML = String.Empty;
                    strSearchPatternXML = @"EANBESTAND*.CSV";
                    break;
                case 8:
                    strSearchPatternZip = @"";
                    strSearchPatternXML = @"*outfits24_export.csv";
                    break;
                case 7:
                    strSearchPatternZip = @"TBCAT_*.zip";
                    strSearchPatternXML = @"TBCAT_*.xml";
                    break;
                case 9999:
                    strSearchPatternZip = @"LB*.ZIP";
                    strSearchPatternXML = @"LB*.XML";
                    break;
                default:
                    DBCode.Write_Prot(string.Format("Unbekannter Importtyp für Firma {0} gefunden!", strUebergabeFirma), m_strORProtokoll, true);
                    return -1;
            }

            // Archives are looked for only when the type has an archive pattern; otherwise
            // listFileInfoZip stays null, which the later checks allow for.
            if (strSearchPatternZip != string.Empty)
            {
                listFileInfoZip = new List<FileInfo>(oDirInfo.GetFiles(strSearchPatternZip));
                // The loop runs backwards so RemoveAt does not shift entries that have not been
                // checked yet.
                for (int i = listFileInfoZip.Count - 1; i >= 0; i--)
                {
                    // A zero-byte file is deleted and, through finally, dropped from the list even
                    // when the delete fails, so an empty file is never staged.
                    if (listFileInfoZip[i].Length == 0)
                    {
                        try
                        {
                            DBCode.Write_Prot(string.Format("Import-Datei {0} wird gelöscht (Dateigröße 0 Bytes)!", listFileInfoZip[i].Name), m_strORProtokoll, true);
                            File.Delete(listFileInfoZip[i].FullName);
                        }
                        catch (Exception)
                        {
                            DBCode.Write_Prot(string.Format("Fehler bei Löschen der Import-Datei {0}!", listFileInfoZip[i].Name), m_strORProtokoll, true);
                        }
                        finally
                        {
                            listFileInfoZip.RemoveAt(i);
                        }
                    }
                }
            }
            // The data-file pattern is never empty after the switch, so this scan runs for every
            // type and gets the same zero-byte cleanup as the archives.
            listFileInfoXML = new List<FileInfo>(oDirInfo.GetFiles(strSearchPatternXML));
            for (int i = listFileInfoXML.Count - 1; i >= 0; i--)
            {
                if (listFileInfoXML[i].Length == 0)
                {
                    try
                    {
                        DBCode.Write_Prot(string.Format("Import-Datei {0} wird gelöscht (Dateigröße 0 Bytes)!", listFileInfoXML[i].Name), m_strORProtokoll, true);
                        File.Delete(listFileInfoXML[i].FullName);
                    }
                    catch (Exception)
                    {
                        DBCode.Write_Prot(string.Format("Fehler bei Löschen der Import-Datei {0}!", listFileInfoXML[i].Name), m_strORProtokoll, true);
                    }
                    finally
                    {
                        listFileInfoXML.RemoveAt(i);
                    }
                }
            }
            // Stock CSV files are collected without the zero-byte check.
            if (strSearchPatternCSV != string.Empty)
            {
                listFileInfoCSV = new List<FileInfo>(oDirInfo.GetFiles(strSearchPatternCSV));
            }

            // With nothing found in any of the three scans the run returns 0 before the UNZIP
            // folder is cleared, so files staged by an earlier run remain there.
            if ((listFileInfoZip == null || listFileInfoZip.Count < 1)
                    && (listFileInfoXML == null || listFileInfoXML.Count < 1)
                    && (listFileInfoCSV == null || listFileInfoCSV.Count < 1))
            {
                DBCode.Write_Prot(string.Format("Es wurde keine Importdatei für Firma {0} im Importverzeichnis {1}  gefunden!", strUebergabeFirma, strImportVerzeichnis), m_strORProtokoll, true);
                return 0;
            }

            // UNZIP is created when missing; when it exists, every file in it is deleted, so the
            // later scan of UNZIP sees only files staged in this run.
            if (!Directory.Exists(strImportVerzeichnis + @"\UNZIP\"))
            {
                try
                {
                    Directory.CreateDirectory(strImportVerzeichnis + @"\UNZIP\");
                }
                catch (Exception e)
                {
                    DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                    return -1;
                }
            }
            else
            {
                try
                {
                    // If any delete fails the run stops with -1 before anything is extracted or
                    // moved, leaving the source files in Pricat.
                    listFileInfoUnZip = new List<FileInfo>(oDirInfo_UNZIP.GetFiles("*.*"));
                    foreach (FileInfo fi in listFileInfoUnZip)
                    {
                        File.Delete(fi.FullName);
                    }
                }
                catch (Exception)
                {
                    DBCode.Write_Prot(string.Format("Es konnten nicht alle temporäre Daten gelöscht werden im Verzeichnis \"unzip\" gelöscht werden."), m_strORProtokoll, true);
                    return -1;
                }
            }

            //Gefundene ZIP-Dateien entpacken und danach löschen
            if (listFileInfoZip != null && listFileInfoZip.Count >= 1)
            {
                foreach (FileInfo fi in listFileInfoZip)
                {
                    // An archive is deleted only after extraction into UNZIP reports success; a
                    // failed archive stays in Pricat and is found again next run.
                    if (MidaVik.MidaVik.extractZip(fi.FullName, strImportVerzeichnis + @"\UNZIP\"))
                    {
                        File.Delete(fi.FullName);
                    }
                }
            }

            if (listFileInfoXML != null && listFileInfoXML.Count >= 1)
            {
                foreach (FileInfo fi in listFileInfoXML)
                {
                    // For type 4 the pattern WS000*.* also matches files ending in .ENDE; these
                    // are deleted instead of staged.
                    if (iImportTyp == 4 && Path.GetExtension(fi.FullName).ToUpper() == ".ENDE")
                    {
                        File.Delete(fi.FullName);
                    }
                    else
                    {
                        // File.Move takes the file out of Pricat, so a staged file is not found
                        // again by the next run's scans.
                        File.Move(fi.FullName, strImportVerzeichnis + @"\UNZIP\" + fi.Name);
                        // For type 7 a companion file whose name is derived by getDateinameTBSTOCK
                        // is moved along with its catalogue file when it exists.
                        if (iImportTyp == 7
                                && File.Exists(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(fi.FullName)))
                        {
                            File.Move(HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(fi.FullName),
                                    strImportVerzeichnis + @"\UNZIP\" + HisTradebyteImport.AI_TradebyteImport.getDateinameTBSTOCK(fi.Name));
                        }
                    }
                }
            }
            // Scanning UNZIP with the data-file pattern collects both the extracted archive
            // contents and the moved files; extracted entries that do not match the pattern are
            // left out.
            listFileInfoUnZip = new List<FileInfo>(oDirInfo_UNZIP.GetFiles(strSearchPatternXML));

            // Stock CSV files are moved into UNZIP and added with their old FileInfo objects; only
            // their Name is read from here on.
            if (strSearchPatternCSV != string.Empty && listFileInfoCSV != null && listFileInfoCSV.Count >= 1)
            {
                foreach (FileInfo fi in listFileInfoCSV)
                {
                    File.Move(fi.FullName, strImportVerzeichnis + @"\UNZIP\" + fi.Name);
                    listFileInfoUnZip.Add(fi);
                }
            }
            // From here each staged file is given a date string and an update kind, and only files
            // at or after the newest full export are chosen for import.
            if (listFileInfoUnZip != null && listFileInfoUnZip.Count >= 1)
            {
                string strImpDatum;
                string strFileName;
                string strLATEST_Datum = string.Empty;
                // Sorting by name gives both lists a fixed order, so names with a leading
                // timestamp come out in time order.
                listFileInfoUnZip = listFileInfoUnZip.OrderBy(o => o.Name).ToList();
                // Types 0 and 7 use update flags: 0 is a full export, 1 a delta and -1 unknown;
                // dates are fixed-width yyyyMMddHHmmss strings.
                if (iImportTyp == 0 || iImportTyp == 7)
                {
                    // Both lists are keyed by file name; listUpdate starts at -1 and listDatum at
                    // empty, so a file whose name and content give nothing is treated as undated
                    // and of unknown kind.
                    SortedList<string, int> listUpdate = new SortedList<string, int>();
                    SortedList<string, string> listDatum = new SortedList<string, string>();
                    foreach (FileInfo fi in listFileInfoUnZip)
                    {
                        strFileName = Path.GetFileName(fi.Name);
                        strImpDatum = Path.GetFileNameWithoutExtension(fi.Name);
                        listUpdate.Add(strFileName, -1);
                        listDatum.Add(strFileName, string.Empty);
                        string strData = string.Empty;
                        if (iImportTyp == 7)
                        {
                            // A type 7 name without extension needs at least 24 characters, with
                            // '_' at index 5 and 20 and 14 date digits between them: "TBCAT_"
                            // followed by yyyyMMddHHmmss, "_" and a suffix.
                            if (strImpDatum.Length >= (24) && strImpDatum.Substring(5, 1) == "_" && strImpDatum.Substring(20, 1) == "_")
                            {
                                string strSearch_strImpDatumNull = strImpDatum.Substring(6, 14);
                                // Building the DateTime only checks the digits; a non-numeric or
                                // out-of-range part throws, and the catch leaves the date empty.
                                try
                                {
                                    //Datum prüfen
                                    new DateTime(Convert.ToInt32(strSearch_strImpDatumNull.Substring(0, 4)),
                                                        Convert.ToInt32(strSearch_strImpDatumNull.Substring(4, 2)),
                                                        Convert.ToInt32(strSearch_strImpDatumNull.Substring(6, 2)),
                                                        Convert.ToInt32(strSearch_strImpDatumNull.Substring(8, 2)),
                                                        Convert.ToInt32(strSearch_strImpDatumNull.Substring(10, 2)),
                                                        Convert.ToInt32(strSearch_strImpDatumNull.Substring(12, 2)));
                                    listDatum[strFileName] = strSearch_strImpDatumNull;
                                }
                                catch
                                {
                                    listDatum[strFileName] = string.Empty;
                                }
                            }
                            // The kind comes from the name; "_FULL" is tested before "_DELTA", and
                            // the test is case-sensitive.
                            if (strFileName.Contains("_FULL"))
                            {
                                listUpdate[strFileName] = 0;
                            }
                            else if (strFileName.Contains("_DELTA"))
                            {
                                listUpdate[strFileName] = 1;
                            }
                            else
                            {
                                listUpdate[strFileName] = -1;
                            }
                        }
                        else
                        {
                            // For type 0 the date comes from the name when it has at least 32
                            // characters and its last '_' sits 15 from the end: the 14 characters
                            // after it are taken unchecked.
                            if (strImpDatum.Length >= 32 && strImpDatum.LastIndexOf("_") == strImpDatum.Length - 15)
                            {
                                listDatum[strFileName] = strImpDatum.Substring(strImpDatum.LastIndexOf("_") + 1);
                            }
                            // Only the first 500 characters are read, so the Datum, Zeit and
                            // Update tags must appear in the file's head; a shorter file leaves
                            // '\0' characters at the end of strData, which the IndexOf searches
                            // ignore.
                            using (StreamReader sr = new StreamReader(fi.FullName))
                            {
                                char[] c = new char[500];
                                if (sr.ReadBlock(c, 0, 500) > 0)
                                {
                                    strData = new string(c);
                                }
                            }
                            if (strData != string.Empty)
                            {
                                int iPos_Start;
                                int iPos_Ende;
                                // The content is searched for a date only when the name gave none.
                                if (listDatum[strFileName] == string.Empty)
                                {
                                    // The end tag must start exactly 17 characters after "<Datum>"
                                    // begins (7 for the tag plus 10 for the value), so only a
                                    // value like dd.MM.yyyy is accepted and rearranged to
                                    // yyyyMMdd.
                                    iPos_Start = strData.IndexOf("<Datum>");
                                    iPos_Ende = strData.IndexOf("</Datum>");
                                    string strDatum = string.Empty;
                                    if (iPos_Start >= 0 && iPos_Ende >= 0 && iPos_Ende == iPos_Start + 17)
                                    {
                                        strDatum = strData.Substring(iPos_Start + 7, 10);
                                        if (strDatum.Substring(2, 1) == "." && strDatum.Substring(5, 1) == ".")
                                        {
                                            strDatum = strDatum.Substring(6, 4) + strDatum.Substring(3, 2) + strDatum.Substring(0, 2);
                                        }
                                        else
                                        {
                                            strDatum = string.Empty;
                                        }
                                    }
                                    // "<Zeit>" is 6 characters and the value 8, hence the offset
                                    // of 14; hh:mm:ss becomes hhmmss.
                                    iPos_Start = strData.IndexOf("<Zeit>");
                                    iPos_Ende = strData.IndexOf("</Zeit>");
                                    string strZeit = string.Empty;
                                    if (iPos_Start >= 0 && iPos_Ende >= 0 && iPos_Ende == iPos_Start + 14)
                                    {
                                        strZeit = strData.Substring(iPos_Start + 6, 8);
                                        if (strZeit.Substring(2, 1) == ":" && strZeit.Substring(5, 1) == ":")
                                        {
                                            strZeit = strZeit.Substring(0, 2) + strZeit.Substring(3, 2) + strZeit.Substring(6, 2);
                                        }
                                        else
                                        {
                                            strZeit = string.Empty;
                                        }
                                    }
                                    // Only when both parts are valid does the file get a
                                    // 14-character date, which compares with name-derived dates on
                                    // equal terms.
                                    if (strDatum != string.Empty && strZeit != string.Empty)
                                    {
                                        listDatum[strFileName] = strDatum + strZeit;
                                    }
                                }

                                // "<Update>" is 8 characters and the value one, so the end tag
                                // must be at offset 9; "0" marks a full export, "1" a delta,
                                // anything else -1, and a missing tag leaves -1.
                                iPos_Start = strData.IndexOf("<Update>");
                                iPos_Ende = strData.IndexOf("</Update>");
                                if (iPos_Start >= 0 && iPos_Ende >= 0 && iPos_Ende == iPos_Start + 9)
                                {
                                    switch (strData.Substring(iPos_Start + 8, 1))
                                    {
                                        case "0":
                                            listUpdate[strFileName] = 0;
                                            break;
                                        case "1":
                                            listUpdate[strFileName] = 1;
                                            break;
                                        default:
                                            listUpdate[strFileName] = -1;
                                            break;
                                    }
                                }
                            }
                        }
                        // strLATEST_Datum ends as the greatest date among dated full exports; as
                        // all dates have the same digit width, string order equals time order.
                        if (listDatum[strFileName] != string.Empty && listUpdate[strFileName] == 0 && string.Compare(listDatum[strFileName], strLATEST_Datum) > 0)
                        {
                            strLATEST_Datum = listDatum[strFileName]; 
                        }
                    }
                    
                    // Every file is listed, but it is imported only if no dated full export
                    // exists, its own date or kind is unknown, or its date is not older than the
                    // newest full export. With a full export at time T, an older full export or a
                    // delta before T is skipped, while the full export at T and later deltas are
                    // imported.
                    foreach (FileInfo fi in listFileInfoUnZip)
                    {
                        strFileName = Path.GetFileName(fi.Name );
                        listDateien.Add(fi.Name);
                        if (strLATEST_Datum == string.Empty
                                || listDatum[strFileName] == string.Empty
                                || listUpdate[strFileName] == -1
                                || string.Compare(listDatum[strFileName], strLATEST_Datum) >= 0)
                        {
                            listDateienImport.Add(fi.Name);
                        }
                    }
                }
                else
                {
                    string strFileNameDate;
                    string strFileNameDate_Latest = string.Empty;
                    string strFileNameDate_CSV = string.Empty;
                    SortedList<string, int> listUhrzeit_Update = new SortedList<string, int>();
                    List<string> listForeigen = new List<string>();
                    foreach (FileInfo fi in listFileInfoUnZip)
                    {
                        strFileName = Path.GetFileName(fi.Name);
                        strImpDatum = Path.GetFileNameWithoutExtension(fi.Name);
                        // Stock CSV files are matched by the prefix and suffix of their pattern
                        // and never raise the latest date of the data files.
                        if (isCSVBestand(strFileName, strSearchPatternCSV))
                        {
                            // An undated stock file gets the key "_name"; that leading '_' later
                            // yields position 0, so it is listed but never imported.
                            strFileNameDate_CSV = string.Empty;
                            listUhrzeit_Update.Add(strFileNameDate_CSV + @"_" + strFileName, -1);
                            // With "eanstock_*.csv" (14 characters) a dated name needs at least 27
                            // characters and its last '_' 15 from the end of the name without
                            // extension; the 14 characters after it become the date in the key.
                            if (strFileName.Length >= strSearchPatternCSV.Length + 13 && strImpDatum.LastIndexOf("_") == strImpDatum.Length - 15)
                            {
                                listUhrzeit_Update.Remove(strFileNameDate_CSV + @"_" + strFileName);
                                strFileNameDate_CSV = strImpDatum.Substring(strImpDatum.LastIndexOf("_") + 1);
                                listUhrzeit_Update.Add(strFileNameDate_CSV + @"_" + strFileName, 2);
                            }
                        }
                        else
                        {
                            // For type 4 only the first file per name without extension, in name
                            // order, is kept; later files with the same base name end up in
                            // neither list.
                            if (iImportTyp == 4)
                            {
                                if (listForeigen.Contains(strImpDatum))
                                {
                                    continue;
                                }
                                listForeigen.Add(strImpDatum);
                            }
                            // For type 8 a name starting like yyyy_MM_dd_HH_mm_ss_ (underscores at
                            // 4, 7, 10, 13, 16 and 19) yields its 14 digits as the date; otherwise
                            // the file's last write time is used.
                            if (iImportTyp == 8 
                                    && strFileName.Substring(4, 1) == "_" && strFileName.Substring(7, 1) == "_" && strFileName.Substring(10, 1) == "_"
                                    && strFileName.Substring(13, 1) == "_" && strFileName.Substring(16, 1) == "_" && strFileName.Substring(19, 1) == "_")
                            {
                                strFileNameDate = strFileName.Substring(0, 4) + strFileName.Substring(5, 2) + strFileName.Substring(8, 2) + strFileName.Substring(11, 2) + strFileName.Substring(14, 2) + strFileName.Substring(17, 2);
                            }
                            else
                            {
                                strFileNameDate = fi.LastWriteTime.ToString("yyyyMMddHHmmss");
                            }
                            listUhrzeit_Update.Add(strFileNameDate + @"_" + strFileName, 0);
                            // strFileNameDate_Latest holds the newest date among the data files,
                            // not counting the stock CSV files.
                            if (string.Compare(strFileNameDate, strFileNameDate_Latest) > 0)
                            {
                                strFileNameDate_Latest = strFileNameDate;
                            }
                        }
                    }
                    int iPos;
                    // Timestamps contain no '_', so the first '_' in a key separates the date from
                    // the file name.
                    foreach (KeyValuePair<string, int> oKeyVal in listUhrzeit_Update)
                    {
                        iPos = oKeyVal.Key.IndexOf(@"_");
                        listDateien.Add(oKeyVal.Key.Substring(iPos + 1));
                        // A file is imported when it has a date and that date is not older than
                        // the newest data file: only the newest data file or files, plus stock
                        // files dated at or after them. If only stock files were found, the latest
                        // date is empty and every dated stock file is imported.
                        if ((iPos != 0 && string.Compare(oKeyVal.Key.Substring(0, iPos), strFileNameDate_Latest) >= 0))
                        {
                            listDateienImport.Add(oKeyVal.Key.Substring(iPos + 1));
                        }
                    }
                }
            }
            // The count covers every listed file, not only those chosen for import.
            return listDateien.Count;
        }
        /// <summary>
        /// Returns the stock CSV pattern "eanstock_*.csv" for types 3, 4, 6 and 8, and an empty
        /// string for every other type.
        /// </summary>
        public static string getSearchPatternCSVBestand(int iImportTyp)
        {
            string strSearchPatternCSV = @"";
            switch (iImportTyp)
            {
                case 0:
                    strSearchPatternCSV = @"";
                    break;
                case 1:
                    strSearchPatternCSV = @"";
                    break;
                case 2:
                    strSearchPatternCSV = @"";
                    break;
                case 3:
                    strSearchPatternCSV = @"eanstock_*.csv";
                    break;
                case 4:
                    strSearchPatternCSV = @"eanstock_*.csv";
                    break;
                case 6:
                    strSearchPatternCSV = @"eanstock_*.csv";
                    break;
                case 8:
                    strSearchPatternCSV = @"eanstock_*.csv";
                    break;
                case 7:
                    strSearchPatternCSV = @"";
                    break;
                case 9999:
                    strSearchPatternCSV = @"";
                    break;
                default:
                    strSearchPatternCSV = @"";
                    break;
            }
            return strSearchPatternCSV;
        }
        /// <summary>
        /// Looks up the type's stock pattern and matches the file name against it.
        /// </summary>
        public static bool isCSVBestand(string strDateiname, int iImportTyp)
        {
            return isCSVBestand(strDateiname, getSearchPatternCSVBestand(iImportTyp));
        }
        /// <summary>
        /// Empty pattern gives false through the first operand, so the Substring calls are not
        /// reached. Otherwise the pattern needs a '*': the name, lowercased, must start with the
        /// text before the first '*' and end with the text after it. "EANSTOCK_X.CSV" becomes
        /// "eanstock_x.csv" and matches "eanstock_*.csv"; a pattern with capital letters would
        /// never match.
        /// </summary>
        public static bool isCSVBestand(string strDateiname, string strSearchPatternCSVBestand)
        {
            return (strSearchPatternCSVBestand != string.Empty
                        && strDateiname.ToLower().StartsWith(strSearchPatternCSVBestand.Substring(0, strSearchPatternCSVBestand.IndexOf("*")))
                        && strDateiname.ToLower().EndsWith(strSearchPatternCSVBestand.Substring(strSearchPatternCSVBestand.IndexOf("*") + 1)));
        }
        /// <summary>
        /// Files images from &lt;import dir&gt;\Bilder named &lt;dealer
        /// number&gt;_&lt;digit&gt;.JPG under the article found through index OR_IART, placing them
        /// below the root from DBCode.GetBILDER(). Returns 1 on success and -1 on a missing setting
        /// or directory, or an index failure; listIArtNr gains each article number that received at
        /// least one image.
        /// </summary>
        private int ImportBilderIArtNr(string strUebergabeFirma, ref DBDatei OR_Artik, ref List<string> listIArtNr, ref AI_WaitForm wait)
        {
            int iReturnValue = 1;
            string strImportVerzeichnis;
            int iBilderImport = 0;
            string strIniDatei = VelnoVan.GlobaleFunktionen.getIniDatei_HisImport(string.Empty, string.Empty);
            string strBilder_Ingested;
            strImportVerzeichnis = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_IMPORTVERZEICHNIS_FIRMA_{0}", getUbergabeFirma_INI(strUebergabeFirma)), string.Empty, strIniDatei);
            if (strImportVerzeichnis.Length < 1)
            {
                DBCode.Write_Prot(string.Format("Es wurde kein Importverzeichnis für Firma {0} gefunden!", strUebergabeFirma), m_strORProtokoll, true);
                return -1;
            }
            // strBilder_Ingested ends with a separator; images are read from here and backed up to
            // its "sich" subfolder.
            strBilder_Ingested = strImportVerzeichnis + Path.DirectorySeparatorChar + "Bilder" + Path.DirectorySeparatorChar;

            SortedList<string, List<string>> listMapping = getBilderMapping(strIniDatei, strUebergabeFirma);
            // Creating "sich" also creates Bilder itself, so the directory check below succeeds
            // and the file array is not null.
            if (!Directory.Exists(strBilder_Ingested + Path.DirectorySeparatorChar + "sich" + Path.DirectorySeparatorChar))
            {
                try
                {
                    Directory.CreateDirectory(strBilder_Ingested + Path.DirectorySeparatorChar + "sich" + Path.DirectorySeparatorChar);
                }
                catch (Exception e)
                {
                    DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                    return -1;
                }
            }

            FileInfo[] listFileInfo_Bilder = null;
            string strBILDER = DBCode.GetBILDER();

            DirectoryInfo oDirInfo = new DirectoryInfo(strBilder_Ingested);
            if (oDirInfo.Exists)
            {
                // The pattern picks names ending in an underscore, one character and .JPG; that
                // character is the image number used below.
                listFileInfo_Bilder = oDirInfo.GetFiles(@"*_?.JPG");
            }

            // Field lengths are read to build a fixed-width key for HISSeek on OR_IART.
            int iIARTNR_Len = OR_Artik.GetFeldLen("H_IARTNR");
            int iFIRMA_Len = OR_Artik.GetFeldLen("FIRMA");
            using (AI_Artikel oArtikel = new AI_Artikel())
            {
                if (listFileInfo_Bilder.Length >= 1)
                {
                    int iWaitStep = 1;
                    int iWaitCount = 0;
                    iWaitStep = VelnoVan.GlobaleFunktionen.getWaitStep(listFileInfo_Bilder.Length);
                    wait.setRange(0, Math.Max(listFileInfo_Bilder.Length, 1), iWaitStep);
                    wait.Value = wait.Minimum;

                    // The index is switched only when there are images; on failure OR_ARTIK is
                    // restored and the run returns -1.
                    if (OR_Artik.select("OR_IART") == DBCode.__r4success)
                    {
                        for (int i = 0; i < listFileInfo_Bilder.Length; i++)
                        {
                            VelnoVan.GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);
                            // The last six characters "_n.JPG" are cut off, so "AB123_2.JPG" gives
                            // the dealer number "AB123".
                            string strH_IARTNR = listFileInfo_Bilder[i].Name.Substring(0, listFileInfo_Bilder[i].Name.Length - 6);
                            // The inner Format builds the format "{0:D03}" when FIRMA is 3 long,
                            // so company "7" becomes "007"; the dealer number is padded with
                            // spaces to the H_IARTNR length. With a length of 10 the key is
                            // "007AB123" plus five spaces.
                            string strIARTNR_Firma_H_IARTNR = string.Format(string.Format("{{0:D0{0}}}", iFIRMA_Len), Convert.ToInt32(strUebergabeFirma)) + strH_IARTNR.PadRight(iIARTNR_Len, ' ');
                            // Images with no matching article stay in Bilder untouched, without a
                            // backup, and are tried again next run.
                            if (OR_Artik.HISSeek(strIARTNR_Firma_H_IARTNR) == DBCode.__r4success)
                            {
                                // strTarget_Filename keeps the "_n.JPG" ending, and main images go
                                // to a folder named after the first three characters of the
                                // article number, with the article's own subfolder below it.
                                string strIArtNr = OR_Artik.GetTrim("IARTNR");
                                string strTarget_Filename = string.Format(@"{0}{1}", strIArtNr, listFileInfo_Bilder[i].Name.Substring(listFileInfo_Bilder[i].Name.Length - 6));
                                string strBilderTarget = strBILDER + strIArtNr.Substring(0, 3);
                                string strBilderTargetIArtNr = strBilderTarget + Path.DirectorySeparatorChar + strIArtNr;
                                // Every matched image is backed up to "sich" before it is placed,
                                // overwriting an earlier backup of the same name.
                                File.Copy(listFileInfo_Bilder[i].FullName, strBilder_Ingested + "sich" + Path.DirectorySeparatorChar + listFileInfo_Bilder[i].Name, true);

                                // With a mapping from the INI the image number selects one or more
                                // targets. Without one, number 1 becomes the main image, number 2
                                // becomes a copy to the main image when none exists, and every
                                // number other than 1 goes into the article subfolder.
                                if (listMapping.Count > 0)
                                {
                                    string strBilderTarget_temp;
                                    // The character just before ".JPG" is the image number, e.g.
                                    // "2" in "AB123_2.JPG".
                                    string strListFIleInfoBilderEmpfaenger = listFileInfo_Bilder[i].Name.Substring(listFileInfo_Bilder[i].Name.Length - 5, 1);
                                    if (listMapping.ContainsKey(strListFIleInfoBilderEmpfaenger))
                                    {
                                        foreach (string strBilderEmpfaenger_Neu in listMapping[strListFIleInfoBilderEmpfaenger])
                                        {
                                            // Target "0" means the main image <IArtNr>.JPG in the
                                            // prefix folder; any other target n means
                                            // <IArtNr>_n.JPG in the article subfolder.
                                            if (strBilderEmpfaenger_Neu == @"0")
                                            {
                                                strTarget_Filename = strIArtNr + ".JPG";
                                                strBilderTarget_temp = strBilderTarget;
                                            }
                                            else
                                            {
                                                strTarget_Filename = string.Format(@"{0}_{1}.JPG", strIArtNr, strBilderEmpfaenger_Neu);
                                                strBilderTarget_temp = strBilderTargetIArtNr;
                                            }
                                            // Existing target files are never overwritten, so a
                                            // second image for the same target is dropped.
                                            if (!File.Exists(strBilderTarget_temp + Path.DirectorySeparatorChar + strTarget_Filename))
                                            {
                                                if (!Directory.Exists(strBilderTarget_temp))
                                                {
                                                    try
                                                    {
                                                        Directory.CreateDirectory(strBilderTarget_temp);
                                                    }
                                                    catch (Exception e)
                                                    {
                                                        DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                        return -1;
                                                    }
                                                }
                                                if (!File.Exists(strBilderTarget_temp + Path.DirectorySeparatorChar + strTarget_Filename))
                                                {
                                                    try
                                                    {
                                                        File.Copy(listFileInfo_Bilder[i].FullName, strBilderTarget_temp + Path.DirectorySeparatorChar + strTarget_Filename);
                                                        // Only a copy to the main image sets the article's
                                                        // picture flag, and only if the article loads.
                                                        if (strBilderEmpfaenger_Neu == @"0" && oArtikel.loadWithIArtNr(strIArtNr))
                                                        {
                                                            oArtikel.setBild(true);
                                                        }
                                                        // Each successful copy counts, so one source image
                                                        // mapped to two targets counts twice.
                                                        iBilderImport++;
                                                        if (!listIArtNr.Contains(strIArtNr))
                                                        {
                                                            listIArtNr.Add(strIArtNr);
                                                        }
                                                    }
                                                    catch
                                                    {
                                                    }
                                                }
                                            }
                                        }

                                        // In mapping mode the source is deleted after all its
                                        // targets are handled, and an image number with no mapping
                                        // entry is deleted as well; the copy in "sich" remains.
                                        File.Delete(listFileInfo_Bilder[i].FullName);
                                    }
                                    else
                                    {
                                        File.Delete(listFileInfo_Bilder[i].FullName);
                                    }
                                }
                                else if (listFileInfo_Bilder[i].Name.Substring(listFileInfo_Bilder[i].Name.Length - 5, 1) != "1")
                                {
                                    // Image number 2 first becomes the main image when the article
                                    // has none yet; it is copied, not moved, because it still goes
                                    // into the subfolder below.
                                    if (listFileInfo_Bilder[i].Name.Substring(listFileInfo_Bilder[i].Name.Length - 5, 1) == "2"
                                            && !File.Exists(strBilderTarget + Path.DirectorySeparatorChar + strIArtNr + ".JPG"))
                                    {
                                        if (!Directory.Exists(strBilderTarget))
                                        {
                                            try
                                            {
                                                Directory.CreateDirectory(strBilderTarget);
                                            }
                                            catch (Exception e)
                                            {
                                                DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                return -1;
                                            }
                                        }
                                        if (!File.Exists(strBilderTarget + Path.DirectorySeparatorChar + strIArtNr + ".JPG"))
                                        {
                                            try
                                            {
                                                File.Copy(listFileInfo_Bilder[i].FullName, strBilderTarget + Path.DirectorySeparatorChar + strIArtNr + ".JPG");
                                                if (oArtikel.loadWithIArtNr(strIArtNr))
                                                {
                                                    oArtikel.setBild(true);
                                                }
                                                iBilderImport++;
                                                if (!listIArtNr.Contains(strIArtNr))
                                                {
                                                    listIArtNr.Add(strIArtNr);
                                                }
                                            }
                                            catch
                                            {
                                            }
                                        }
                                    }
                                    // Every number other than 1 is moved into the article
                                    // subfolder under its "_n" name; if that file already exists
                                    // the source is deleted instead.
                                    if (!File.Exists(strBilderTargetIArtNr + Path.DirectorySeparatorChar + strTarget_Filename))
                                    {
                                        if (!Directory.Exists(strBilderTargetIArtNr))
                                        {
                                            try
                                            {
                                                Directory.CreateDirectory(strBilderTargetIArtNr);
                                            }
                                            catch (Exception e)
                                            {
                                                DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                return -1;
                                            }
                                        }
                                        if (!File.Exists(strBilderTargetIArtNr + Path.DirectorySeparatorChar + strTarget_Filename))
                                        {
                                            try
                                            {
                                                File.Move(listFileInfo_Bilder[i].FullName, strBilderTargetIArtNr + Path.DirectorySeparatorChar + strTarget_Filename);
                                                iBilderImport++;
                                                if (!listIArtNr.Contains(strIArtNr))
                                                {
                                                    listIArtNr.Add(strIArtNr);
                                                }
                                            }
                                            catch
                                            {
                                            }
                                        }
                                    }
                                    else
                                    {
                                        File.Delete(listFileInfo_Bilder[i].FullName);
                                    }
                                }
                                else if (listFileInfo_Bilder[i].Name.Substring(listFileInfo_Bilder[i].Name.Length - 5, 1) == "1")
                                {
                                    // Image number 1 is moved to the main image only when there is
                                    // none; otherwise the source is deleted, so an existing main
                                    // image is kept.
                                    if (!File.Exists(strBilderTarget + Path.DirectorySeparatorChar + strIArtNr + ".JPG"))
                                    {
                                        if (!Directory.Exists(strBilderTarget))
                                        {
                                            try
                                            {
                                                Directory.CreateDirectory(strBilderTarget);
                                            }
                                            catch (Exception e)
                                            {
                                                DBCode.Write_Prot(e.ToString(), m_strORProtokoll, true);
                                                return -1;
                                            }
                                        }
                                        if (!File.Exists(strBilderTarget + Path.DirectorySeparatorChar + strIArtNr + ".JPG"))
                                        {
                                            try
                                            {
                                                File.Move(listFileInfo_Bilder[i].FullName, strBilderTarget + Path.DirectorySeparatorChar + strIArtNr + ".JPG");
                                                if (oArtikel.loadWithIArtNr(strIArtNr))
                                                {
                                                    oArtikel.setBild(true);
                                                }
                                                iBilderImport++;
                                                if (!listIArtNr.Contains(strIArtNr))
                                                {
                                                    listIArtNr.Add(strIArtNr);
                                                }
                                            }
                                            catch
                                            {
                                            }
                                        }
                                    }
                                    else
                                    {
                                        File.Delete(listFileInfo_Bilder[i].FullName);
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        DBCode.Write_Prot(string.Format(@"Es kann nicht auf Index OR_IART für OR_Artik gewechselt werden"), m_strORProtokoll, true);
                        OR_Artik.select("OR_ARTIK");
                        return -1;
                    }
                }
            }
            // The OR_ARTIK index is restored on every path that reaches the end, even when no
            // image was found.
            OR_Artik.select("OR_ARTIK");
            DBCode.Write_Prot(string.Format("Es wurden {0} Bilder für Firma {1} zugeordnet.", iBilderImport, string.Format("{0:D02}", Convert.ToInt32(strUebergabeFirma))), m_strORProtokoll, true);
            return iReturnValue;
        }

        /// <summary>
        /// Reads DORRATOR_BILDERMAPPING_&lt;company&gt; as a comma-separated list of entries "a:b",
        /// each one digit, colon, one digit after trimming. An image numbered b is placed as target
        /// a; "0:2,3:2" maps image 2 to the key "2" with targets "0" and "3". Malformed entries are
        /// skipped, and an empty setting yields an empty mapping, which switches ImportBilderIArtNr
        /// to its fixed rules.
        /// </summary>
        private SortedList<string, List<string>> getBilderMapping(string strIniDatei, string strUebergabeFirma)
        {
            SortedList<string, List<string>> listMapping = new SortedList<string, List<string>>();
            string strForeign;
            string strInArticle;
            string[] astrBilderMapping = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_BILDERMAPPING_{0}", getUbergabeFirma_INI(strUebergabeFirma)), string.Empty, strIniDatei).Split(',');
            foreach (string strMapping in astrBilderMapping)
            {
                if (strMapping.Trim().Length == 3 && strMapping.Trim().Substring(1, 1) == ":")
                {
                    strForeign = strMapping.Trim().Substring(0, 1);
                    strInArticle = strMapping.Trim().Substring(2, 1);
                    // Each part is one character, so Contains on "0123456789" is a digit check.
                    if ("0123456789".Contains(strInArticle) && "0123456789".Contains(strForeign))
                    {
                        if (!listMapping.ContainsKey(strInArticle))
                        {
                            listMapping.Add(strInArticle, new List<string>());
                        }
                        // Duplicate entries add a target only once, so an image is not copied to
                        // the same file twice.
                        if (!listMapping[strInArticle].Contains(strForeign))
                        {
                            listMapping[strInArticle].Add(strForeign);
                        }
                    }
                }
            }
            return listMapping;
        }

        /// <summary>
        /// Gives the company number as used in INI keys: below 100 it is padded to two digits ("5"
        /// and "005" become "05"), otherwise written without leading zeros ("0123" becomes "123").
        /// A non-numeric value makes Convert.ToInt32 throw.
        /// </summary>
        public static string getUbergabeFirma_INI(string strUebergabeFirma)
        {
            string strUebergabeFirma_INI = strUebergabeFirma;
            if (Convert.ToInt32(strUebergabeFirma) < 100)
            {
                strUebergabeFirma_INI = string.Format(@"{0:D02}", Convert.ToInt32(strUebergabeFirma));
            }
            else
            {
                strUebergabeFirma_INI = string.Format(@"{0}", Convert.ToInt32(strUebergabeFirma));
            }
            return strUebergabeFirma_INI;
        }

        /// <summary>
        /// Writes the dealer numbers to custom properties only when both property IDs have at least
        /// four characters. The image number goes to the IARTNR property when
        /// m_iBildNummerGleichArtikelNr is 0; it is cleared when that setting is non-zero and
        /// m_iAenderung_IArtNr_ArtikelNr is positive, and otherwise left as is. The article number
        /// property is always written.
        /// </summary>
        private void ImportXML_schreibeCustProp_HArtikelNr_HIArtNr(ref AI_Artikel Artikel, ref AI_dorraTorArtikel XMLArtikel)
        {
            if (m_strCustARTNR_ID.Length >=4
                            && m_strCustIARTNR_ID.Length >=4 )
            {
                if (m_iBildNummerGleichArtikelNr == 0)
                {
                    Artikel.setCustProp(m_strCustIARTNR_ID, XMLArtikel.BildNr);
                }
                else if (m_iAenderung_IArtNr_ArtikelNr > 0)
                {
                    Artikel.setCustProp(m_strCustIARTNR_ID, string.Empty);
                }
                Artikel.setCustProp(m_strCustARTNR_ID, XMLArtikel.ArtikelNr);
            }
        }

        /// <summary>
        /// Upserts the article's OR_ARTIK row and its OR_ARTGR size rows, and for an existing
        /// article also deletes size rows whose size is no longer a key in POS_EAN_GG. astrXMLEAN,
        /// astrXMLGroessenOrg and astrXMLEANOrg are read as parallel arrays by the same index.
        /// </summary>
        private void ImportXML_schreibe_OR_ARTIK_ARTGR(ref DBDatei OR_ARTIK, ref DBDatei OR_ARTGR, string strIArtNr, bool bNeuanlage, 
                                                        string strOR_Firma, string strHaendlerArtikelNr, string strHaendlerBildNr, int iBildNummerGleichArtikelNr, int iAenderung_IArtNr_ArtikelNr, char[] vcTrennzeichen,
                                                        Dictionary<string, string> POS_EAN_GG, string[] astrXMLEAN, string[] astrXMLPOS, string[] astrXMLGroessenOrg, string[] astrXMLEANOrg)
        {
            string strZusammengesetzteArtNr = string.Empty;
            // The article number's separator-split parts are joined for H_ARTNR, so "12-34/5" with
            // '-' and '/' gives "12345"; H_ARTNRANZ keeps the original form.
            foreach (string strArtikelNr in strHaendlerArtikelNr.Split(vcTrennzeichen))
            {
                strZusammengesetzteArtNr += strArtikelNr;
            }
            // OR_ARTIK is looked up by article number followed by company; when the seek fails a
            // new row is appended.
            if (OR_ARTIK.HISSeek(strIArtNr + strOR_Firma) != DBCode.__r4success)
            {
                if (OR_ARTIK.NeuAppend() == DBCode.__r4success)
                {
                    // All field writes happen only while the lock is held; if HISLock fails, the
                    // row is left unwritten or unchanged with no log entry.
                    if (OR_ARTIK.HISLock())
                    {
                        OR_ARTIK.Put("IARTNR", strIArtNr);
                        OR_ARTIK.Put("FIRMA", strOR_Firma);
                        // Same rule as for the custom property: the image number is stored when
                        // the setting is 0, cleared when the change setting is positive, and
                        // otherwise kept.
                        if (iBildNummerGleichArtikelNr == 0)
                        {
                            OR_ARTIK.Put("H_IARTNR", strHaendlerBildNr);
                        }
                        else if (iAenderung_IArtNr_ArtikelNr > 0)
                        {
                            OR_ARTIK.Put("H_IARTNR", string.Empty);
                        }
                        OR_ARTIK.Put("H_ARTNR", strZusammengesetzteArtNr);
                        OR_ARTIK.Put("H_ARTNRANZ", strHaendlerArtikelNr);
                        // DEAKTIV is emptied on every write, both for new and for existing rows.
                        OR_ARTIK.Put("DEAKTIV", string.Empty);

                        OR_ARTIK.SchreibeAZ();
                        OR_ARTIK.unlock();
                    }
                }
            }
            else
            {
                if (OR_ARTIK.HISLock())
                {
                    if (iBildNummerGleichArtikelNr == 0)
                    {
                        OR_ARTIK.Put("H_IARTNR", strHaendlerBildNr);
                    }
                    else if (iAenderung_IArtNr_ArtikelNr > 0)
                    {
                        OR_ARTIK.Put("H_IARTNR", string.Empty);
                    }
                    OR_ARTIK.Put("H_ARTNR", strZusammengesetzteArtNr);
                    OR_ARTIK.Put("H_ARTNRANZ", strHaendlerArtikelNr);
                    OR_ARTIK.Put("DEAKTIV", string.Empty);

                    OR_ARTIK.SchreibeAZ();
                    OR_ARTIK.unlock();
                }
            }
            // POS_EAN_GG maps a size key to an EAN; only sizes with a non-empty EAN found in
            // astrXMLEAN are written, and the first matching index selects the original size text
            // and EAN.
            foreach (KeyValuePair<string, string> O in POS_EAN_GG)
            {
                if (O.Value != string.Empty && Array.IndexOf(astrXMLEAN, O.Value) >= 0)
                {
                    // On the default OR_ARTGR index the key is article, size, then company.
                    if (OR_ARTGR.HISSeek(strIArtNr + O.Key + strOR_Firma) != DBCode.__r4success)
                    {
                        if (OR_ARTGR.NeuAppend() == DBCode.__r4success)
                        {
                            if (OR_ARTGR.HISLock())
                            {
                                OR_ARTGR.Put("IARTNR", strIArtNr);
                                OR_ARTGR.Put("GROESSE", O.Key);
                                OR_ARTGR.Put("FIRMA", strOR_Firma);
                                OR_ARTGR.Put("H_GROETXT", astrXMLGroessenOrg[Array.IndexOf(astrXMLEAN, O.Value)]);
                                OR_ARTGR.Put("H_EAN", astrXMLEANOrg[Array.IndexOf(astrXMLEAN, O.Value)]);
                                OR_ARTGR.SchreibeAZ();
                                OR_ARTGR.unlock();
                            }
                        }
                    }
                    else
                    {
                        if (OR_ARTGR.HISLock())
                        {
                            OR_ARTGR.Put("H_GROETXT", astrXMLGroessenOrg[Array.IndexOf(astrXMLEAN, O.Value)]);
                            OR_ARTGR.Put("H_EAN", astrXMLEANOrg[Array.IndexOf(astrXMLEAN, O.Value)]);
                            OR_ARTGR.SchreibeAZ();
                            OR_ARTGR.unlock();
                        }
                    }
                }
            }
            // The cleanup runs only for existing articles, since a new one has no older size rows.
            if (!bNeuanlage)
            {
                List<string> listDelete = new List<string>();
                // On OR_ARTG2 the key order is article, company, then size, so one seek reaches
                // all size rows of this article.
                OR_ARTGR.select("OR_ARTG2");
                try
                {
                    OR_ARTGR.HISSeek(strIArtNr + strOR_Firma);
                    // The seek result is not checked; comparing the article and company fields
                    // stops the walk at the first row of another article or at the end of the
                    // file.
                    while (OR_ARTGR.GetTrim("IARTNR") == strIArtNr && OR_ARTGR.GetTrim("FIRMA") == strOR_Firma && !OR_ARTGR.eof())
                    {
                        string strSearchOR_ARTGR = OR_ARTGR.GetTrim("GROESSE");
                        // Sizes are first collected and deleted afterwards, so deleting does not
                        // move the record pointer during the walk. A size that is a key in
                        // POS_EAN_GG is kept even when its EAN was not in the import.
                        if (!POS_EAN_GG.ContainsKey(strSearchOR_ARTGR) && !listDelete.Contains(strSearchOR_ARTGR))
                        {
                            listDelete.Add(strSearchOR_ARTGR);
                        }
                        OR_ARTGR.HISSkip();
                    }
                    // Each size is sought again on OR_ARTG2 and deleted only while it is locked.
                    foreach (string strDelete in listDelete)
                    {
                        if (OR_ARTGR.HISSeek(strIArtNr + strOR_Firma + strDelete) == DBCode.__r4success)
                        {
                            if (OR_ARTGR.HISLock())
                            {
                                OR_ARTGR.LoeschSatz();
                                OR_ARTGR.SchreibeAZ();
                                OR_ARTGR.unlock();
                            }
                        }
                    }
                }
                catch
                {
                }
                finally
                {
                    // Any exception in the cleanup is ignored, and the default index OR_ARTGR is
                    // restored in every case.
                    OR_ARTGR.select("OR_ARTGR");
                }
            }
        }
    }
}
