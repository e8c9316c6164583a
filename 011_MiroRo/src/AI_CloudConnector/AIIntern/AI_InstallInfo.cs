/*
 * Collects installation details from this machine, writes them into INI files, copies them into an
 * InstallInfo work folder, zips them and posts them as a JSON request to a cloud function chosen
 * by InstallInfoModus. The public InstallInfoErzeugenSenden first decides whether a report may
 * run, using the HISSYVONO variable, the OS check, the hours since the last stored report and
 * whether a customer key is known. It then hands off to the private overload: generate files,
 * pack, send, and finally delete the work folder. The static m_bDebug flag is set at the start of
 * each public send run and controls every schreibeDebug write until the next run sets it again.
 * The mode picks the INI file prefix, the zip and INI key suffix, the request class and the cloud
 * function.
 */
using HisCloudLib.AIIntern.InstallInfo;
using MiroRo.AI_CloudConnector.AIIntern;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.Windows.Forms;

namespace MiroRo.AI_CloudConnector.AIIntern
{
    /// <summary>
    /// Diese Klasse beinhaltet Funktionen der AI Intern für HIS-Installationsinformationen der Kunden
    /// </summary>
    public static class AI_InstallInfo
    {
        #region "Konstante & Variablen"
        /// <summary>
        /// Shared debug switch read by schreibeDebug. It is only refreshed in the public
        /// InstallInfoErzeugenSenden, so callers that go straight to InstallInfoDatenErzeugen or
        /// SysteminfoErzeugen log according to the last value set, which starts as false.
        /// </summary>
        private static bool m_bDebug = false;
        #endregion

        #region "Funktionen und Prozeduren"

        /// <summary>
        /// True only when the global INI holds exactly "1" under [Debug] Debug_InstallInfo. A
        /// missing key falls back to "0", so debug logging stays off.
        /// </summary>
        public static bool getDebug()
        {
            return MiroRoNET.GetIniGlobal("Debug", "Debug_InstallInfo", "0") == "1";
        }

        /// <summary>
        /// Gives the file name prefix for the generated info INIs, for example "QuabeTra" yields
        /// "QuabeTra_Versionsinfo.ini". An enum value outside the four listed members yields an
        /// empty prefix, so the file would be named "_Versionsinfo.ini".
        /// </summary>
        private static string getPrefix(InstallInfoModus iModus)
        {
            string strPrefix = "";
            switch (iModus)
            {
                case InstallInfoModus.QuabeTra:
                    strPrefix = "QuabeTra";
                    break;
                case InstallInfoModus.HisNotebook:
                    strPrefix = "HisNotebook";
                    break;
                case InstallInfoModus.QuabeTraInvAufNotebook:
                    strPrefix = "QuabeTraInvAuf";
                    break;
                case InstallInfoModus.MeldeZaInvAufNotebook:
                    strPrefix = "MeldeZaInvAuf";
                    break;
                default:
                    break;
            }
            return strPrefix;
        }

        /// <summary>
        /// Gives the mode tag used in the zip file name and in the INI key for the last report
        /// time. An unknown mode gives an empty string, which in turn makes getFormatStringDateiZip
        /// return an empty pattern.
        /// </summary>
        private static string getSuffix(InstallInfoModus iModus)
        {
            string strSuffix = "";
            switch (iModus)
            {
                case InstallInfoModus.QuabeTra:
                    strSuffix = "HIS_WIN";
                    break;
                case InstallInfoModus.HisNotebook:
                    strSuffix = "HIS_NOTEBOOK";
                    break;
                case InstallInfoModus.QuabeTraInvAufNotebook:
                    strSuffix = "QUABETRA_INVAUF";
                    break;
                case InstallInfoModus.MeldeZaInvAufNotebook:
                    strSuffix = "MELDEZA_INVAUF";
                    break;
                default:
                    break;
            }
            return strSuffix;
        }

        /// <summary>
        /// Builds the pattern that InstallInfoDatenPacken fills with a yyyyMMdd_HHmmss timestamp to
        /// name the zip archive.
        /// </summary>
        private static string getFormatStringDateiZip(InstallInfoModus iModus)
        {
            string strSuffix = getSuffix(iModus);
            if (strSuffix != string.Empty)
            {
                // Doubled braces survive this Format call as a {0} placeholder for the timestamp.
                // For QuabeTra the result is "HIS_WINInstallInfo_HIS_WIN_{0}.zip", which becomes
                // "HIS_WINInstallInfo_HIS_WIN_20240101_120000.zip". An unknown mode yields an
                // empty string.
                strSuffix = string.Format("{0}InstallInfo_{0}_{{0}}.zip", strSuffix);
            }
            return strSuffix;
        }

        /// <summary>
        /// Entry point that gates and runs one report. iMaxStunden is the minimum number of hours
        /// between two reports, and a negative value turns this limit off. Every exception is
        /// swallowed by the outer catch, so callers get no signal of failure other than the debug
        /// log.
        /// </summary>
        public static void InstallInfoErzeugenSenden(InstallInfoModus iModus, int iMaxStunden)
        {
            try
            {
                // Read the debug flag first so that all later checks in this run log, or stay
                // silent, consistently.
                m_bDebug = getDebug();
                schreibeDebug("Aufruf InstallInfoErzeugenSenden aus Programm " + System.IO.Path.GetFileName(System.Windows.Forms.Application.ExecutablePath), false);

                // When the HISSYVONO environment variable is set, no report is made. Only the
                // debug setting together with its own override key lets the report run anyway.
                if (System.Environment.GetEnvironmentVariable("HISSYVONO") != null)
                {
                    if (m_bDebug && MiroRoNET.GetIniGlobal("Debug", "Senden_InstallInfo_HISSYVONO", "0") == "1")
                    {
                        schreibeDebug("Senden/Erzeugen InstallInfo TROTZ Umgebungsvariable HISSYVONO wegen Debug");
                    }
                    else
                    {
                        schreibeDebug("KEIN Senden/Erzeugen InstallInfo wegen Umgebungsvariable HISSYVONO");
                        return;
                    }
                }

                // Reporting stops when the OS check fails. The debug text names this case as a
                // Windows version below 7.
                if (!AI_GlobaleFunktionenCS.OS_isWin7(true))
                {
                    schreibeDebug("KEIN Senden/Erzeugen InstallInfo wegen Windows-Version < 7");
                    return;
                }

                // Taken before any work is done, so the stored report time is the start of this
                // run, not its end.
                string strTimestampUpdateIni = System.DateTime.Now.ToString("yyyyMMddHHmmss");

                // Key name looks like "Timestamp_Meldung_HIS_WIN" for QuabeTra and is read from
                // section InstallInfo_Meldung.
                string strIniKey_InstallInfo_Timestamp_Meldung = getIniKey_InstallInfo_Timestamp_Meldung(iModus);
                string strTimeStampLetzteMeldung = MiroRoNET.GetIniGlobal("InstallInfo_Meldung", strIniKey_InstallInfo_Timestamp_Meldung, "");
                System.DateTime dtLetzteMeldung = DateTime.MinValue;
                // Only a 14 character yyyyMMddHHmmss value is parsed. Anything else, or a value
                // that does not form a valid date, leaves MinValue, which always passes the hour
                // check below and allows a report.
                if (strTimeStampLetzteMeldung.Length == 14)
                {
                    try
                    {
                        dtLetzteMeldung = new System.DateTime(Convert.ToInt32(strTimeStampLetzteMeldung.Substring(0, 4)), Convert.ToInt32(strTimeStampLetzteMeldung.Substring(4, 2)), Convert.ToInt32(strTimeStampLetzteMeldung.Substring(6, 2)), Convert.ToInt32(strTimeStampLetzteMeldung.Substring(8, 2)), Convert.ToInt32(strTimeStampLetzteMeldung.Substring(10, 2)), Convert.ToInt32(strTimeStampLetzteMeldung.Substring(12, 2)));
                    }
                    catch
                    {
                        // ignorieren Fehler
                    }
                }
                // Example: with iMaxStunden = 24 and a last report 20 hours ago, the last time
                // lies after now minus 24 hours, so this run stops. With iMaxStunden = 0 only a
                // stored time in the future blocks.
                if (iMaxStunden >= 0)
                {
                    if (dtLetzteMeldung > System.DateTime.Now.AddHours(iMaxStunden * (-1)))
                    {
                        schreibeDebug(string.Format("KEIN Senden/Erzeugen InstallInfo, da bereit in den letzten {0} Stunden gesendet (um {1})", iMaxStunden, dtLetzteMeldung.ToString("dd.MM.yyyy HH:mm:ss")));
                        return;
                    }
                }

                string strAIKundKenn = "";
                string strAIKundNr = "";
                // The customer key and number come from the main mandant. When that object is not
                // valid both stay empty and the check below stops the run.
                using (AI_Mandant oAIMandant_Haupt = AI_Mandant.getObject(AI_Mandant.getHauptMandant()))
                {
                    if (oAIMandant_Haupt.isValid())
                    {
                        strAIKundKenn = oAIMandant_Haupt.getAIKundKenn();
                        strAIKundNr = oAIMandant_Haupt.getAIKundNr();
                    }
                }
                if (strAIKundKenn.Trim() == string.Empty)
                {
                    schreibeDebug(string.Format("KEIN Senden/Erzeugen InstallInfo, da Kundenkennung unbekannt"));
                    return;
                }

                schreibeDebug(string.Format("START - InstallInfoErzeugenSenden {0}", AI_InstallInfo.getPrefix(iModus)), false);
                // Values are handed on so the private overload does not have to look up the
                // mandant a second time. Zipping is always requested from here.
                if (InstallInfoErzeugenSenden(iModus, strAIKundKenn, strAIKundNr, true))
                {
                    schreibeDebug(string.Format("OK"));
                    // The timestamp is stored only after a successful send. After a failure the
                    // old value stays, so the next call tries again regardless of iMaxStunden.
                    MiroRoNET.SetIniGlobal(strTimestampUpdateIni, "InstallInfo_Meldung", strIniKey_InstallInfo_Timestamp_Meldung);
                }
                else
                {
                    schreibeDebug(string.Format("FEHLER"));
                }
                schreibeDebug("ENDE - InstallInfoErzeugenSenden");
                return;
            }
            catch
            {
                // wenn was schief geht, ist es halt so
                return;
            }
        }

        /// <summary>
        /// Does the actual work: generate the files, optionally zip them, send them, then remove
        /// the work folder. When no customer key is passed it looks one up from the main mandant,
        /// and when none can be found nothing happens and false is returned. The result is true
        /// only when the cloud call succeeded and the response errorcode was 0.
        /// </summary>
        private static bool InstallInfoErzeugenSenden(InstallInfoModus iModus, string strAIKundenKennung = "", string strAIKundenNummer = "", bool bZip = true)
        {
            bool bErgebnis = false;

            if (strAIKundenKennung == string.Empty)
            {
                // ohne Parameter -> Mandant ermitteln
                using (AI_Mandant oAIMandant_Haupt = AI_Mandant.getObject(AI_Mandant.getHauptMandant()))
                {
                    if (oAIMandant_Haupt.isValid())
                    {
                        strAIKundenKennung = oAIMandant_Haupt.getAIKundKenn();
                        strAIKundenNummer = oAIMandant_Haupt.getAIKundNr();
                    }
                }
            }

            if (strAIKundenKennung != string.Empty)
            {
                List<string> listInstallInfoDateien = null;
                // The DBF, USER and SCHUH paths from TaldeVik.DBCode serve as the sources for data
                // files, INI files and program files. No cutoff date is passed, so a full rebuild
                // runs and any existing work folder is wiped first.
                if (InstallInfoDatenErzeugen(iModus, ref listInstallInfoDateien, TaldeVik.DBCode.GetDBF(), TaldeVik.DBCode.GetUSER(), TaldeVik.DBCode.GetSCHUH(), AI_InstallInfo.getInstallInfoPfad()))
                {
                    if (listInstallInfoDateien != null && listInstallInfoDateien.Count > 0)
                    {
                        if (bZip)
                        {
                            // Zip failure returns an empty string. In that case the list is left
                            // as it is, and the individual files are sent unpacked instead.
                            string strInstallInfoDatei_Zip = InstallInfoDatenPacken(iModus, listInstallInfoDateien);
                            // On success the list is replaced by the single archive, so the server
                            // receives one file instead of many.
                            if (strInstallInfoDatei_Zip != string.Empty && File.Exists(strInstallInfoDatei_Zip))
                            {
                                listInstallInfoDateien.Clear();
                                listInstallInfoDateien.Add(strInstallInfoDatei_Zip);
                            }
                        }

                        schreibeDebug("  START - InstallInfo senden");
                        bErgebnis = Senden_InstallInfo(iModus, listInstallInfoDateien, strAIKundenKennung, strAIKundenNummer);
                        schreibeDebug("  " + (bErgebnis ? "OK" : "FEHLER"));
                        schreibeDebug("  ENDE - InstallInfo senden");

                        schreibeDebug("  START - InstallInfo-Daten loeschen");
                        // The work folder, including the zip, is deleted whether the send worked
                        // or not. The info INIs written into the USER folder are not part of this
                        // folder and remain.
                        InstallInfoDatenLoeschen(AI_InstallInfo.getInstallInfoPfad());
                        schreibeDebug("  ENDE - InstallInfo-Daten loeschen");
                    }
                }
            }

            return bErgebnis;
        }

        /// <summary>
        /// Creates a timestamped archive, for example
        /// "...\XChange\InstallInfo\HIS_WINInstallInfo_HIS_WIN_20240101_120000.zip", inside the
        /// same work folder as the files it packs. Returns the archive path, or an empty string
        /// when creating it throws.
        /// </summary>
        private static string InstallInfoDatenPacken(InstallInfoModus iModus, List<string> listInstallInfoDateien)
        {
            string strInstallInfoZip = Path.Combine(AI_InstallInfo.getInstallInfoPfad(), string.Format(AI_InstallInfo.getFormatStringDateiZip(iModus), System.DateTime.Now.ToString("yyyyMMdd_HHmmss")));
            try
            {
                MidaVik.MidaVik.createZip(strInstallInfoZip, listInstallInfoDateien.ToArray(), true, false);
            }
            catch
            {
                // Callers check for an empty string to tell that packing failed.
                strInstallInfoZip = "";
            }
            return strInstallInfoZip;
        }
        
        /// <summary>
        /// Full rebuild variant. DateTime.MinValue as cutoff forces the non-update path in the
        /// overload below.
        /// </summary>
        public static bool InstallInfoDatenErzeugen(InstallInfoModus iModus, ref List<string> listDateien, string strQuellVerzeichnisDBF, string strQuellVerzeichnisINI, string strQuellVerzeichnisEXE, string strInstallInfoPfad)
        {
            return InstallInfoDatenErzeugen(iModus, ref listDateien, strQuellVerzeichnisDBF, strQuellVerzeichnisINI, strQuellVerzeichnisEXE, strInstallInfoPfad, DateTime.MinValue);
        }

        /// <summary>
        /// Fills listDateien with the paths of the files copied into strInstallInfoPfad and always
        /// returns true once it reaches the end. Exceptions from directory creation or listing
        /// propagate to the caller. In update mode, when the work folder already exists and a
        /// cutoff is given, the full generators are skipped and only the memo info and files
        /// changed since the cutoff are handled.
        /// </summary>
        public static bool InstallInfoDatenErzeugen(InstallInfoModus iModus, ref List<string> listDateien, string strQuellVerzeichnisDBF, string strQuellVerzeichnisINI, string strQuellVerzeichnisEXE, string strInstallInfoPfad, System.DateTime dtUpdate_LastWriteTimeAb)
        {
            // The caller's list is always replaced, so stale entries from an earlier call never
            // carry over.
            listDateien = new List<string>();

            // Both conditions are needed: with no existing folder there is nothing to update, and
            // with MinValue every file would count as changed anyway.
            bool bUpdateFlag = Directory.Exists(strInstallInfoPfad) && dtUpdate_LastWriteTimeAb > DateTime.MinValue;

            if (!bUpdateFlag)
            {
                // A full rebuild starts from an empty work folder so that files from an earlier
                // run are not sent again.
                InstallInfoDatenLoeschen(strInstallInfoPfad);
            }

            if (!Directory.Exists(strInstallInfoPfad))
            {
                Directory.CreateDirectory(strInstallInfoPfad);
            }

            // EXE und DLLs
            if (!bUpdateFlag)
            {
                schreibeDebug("  START - VersionsinfoErzeugen");
                // EXE and DLL versions are written under the USER folder, not into the work
                // folder. The generated info INIs are written before the copy loop below, which
                // only picks up files whose names match its mask.
                VersionsinfoErzeugen(iModus, strQuellVerzeichnisEXE, strQuellVerzeichnisINI);
                schreibeDebug("  ENDE - VersionsinfoErzeugen");
            }

            // DBFs
            if (!bUpdateFlag)
            {
                schreibeDebug("  START - DBFInfoErzeugen");
                DBFInfoErzeugen(iModus, strQuellVerzeichnisDBF, strQuellVerzeichnisINI);
                schreibeDebug("  ENDE - DBFInfoErzeugen");
            }

            // Memo-Felder
            bool bMemoUpdate = !bUpdateFlag;
            // In update mode the memo INI is rebuilt only when at least one memo file exists and
            // is newer than the cutoff. The loop stops at the first such file because one change
            // is enough.
            if (!bMemoUpdate)
            {
                string strPfadMemoAbsolut = Path.Combine(strQuellVerzeichnisDBF, "MEMO");
                foreach (string strDateiname in AI_GlobaleFunktionenCS.getListeMemoDateien4ConvertToINI())
                {
                    string strDateiPfadAbsolut = Path.Combine(strPfadMemoAbsolut, strDateiname);

                    bMemoUpdate = File.Exists(strDateiPfadAbsolut) && File.GetLastWriteTime(strDateiPfadAbsolut) > dtUpdate_LastWriteTimeAb;
                    if (bMemoUpdate)
                    {
                        break;
                    }
                }
            }
            if (bMemoUpdate)
            {
                schreibeDebug("  START - Memoinfo erzeugen");
                MemoinfoErzeugen(iModus, strQuellVerzeichnisDBF, strQuellVerzeichnisINI);
                schreibeDebug("  ENDE - Memoinfo erzeugen");
            }

            // Systeminfo
            if (!bUpdateFlag)
            {
                schreibeDebug("  START - SysteminfoErzeugen");
                SysteminfoErzeugen(iModus, strQuellVerzeichnisINI);
                schreibeDebug("  ENDE - SysteminfoErzeugen");
            }

            // INIs  müssen vorher redirected/geschrieben sind
            foreach (string strIniDatei in Directory.GetFiles(strQuellVerzeichnisINI, "HIS*.INI"))
            {
                // Full mode copies every HIS*.INI. Update mode copies only those written at or
                // after the cutoff, so an exact match of times still counts as changed.
                if (!bUpdateFlag || File.GetLastWriteTime(strIniDatei) >= dtUpdate_LastWriteTimeAb)
                {
                    try
                    {
                        // Copy and list entry are done together, so a file that fails to copy is
                        // silently left out of the list rather than listed without existing.
                        File.Copy(strIniDatei, Path.Combine(strInstallInfoPfad, Path.GetFileName(strIniDatei)), true);
                        listDateien.Add(Path.Combine(strInstallInfoPfad, Path.GetFileName(strIniDatei)));
                    }
                    catch
                    {
                    }
                }
            }

            // Extra files are added per mode: QuabeTra takes several INIs and DBF tables,
            // HisNotebook only global.ini, and the other modes none.
            List<string> pListDateienExtra = new List<string>();

            switch (iModus)
            {
                case InstallInfoModus.QuabeTra:
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisINI, "AUFTRAG.INI"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisINI, "global.ini"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisINI, "Umlagern.ini"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisDBF, @"XChange\KassenInis_Zentrale\HISKasseXCM_000.ini"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisDBF, "MANDANT.DBF"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisDBF, "FIRMEN.DBF"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisDBF, "FILIALEN.DBF"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisDBF, "FILSTAT.DBF"));
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisDBF, "ISHOP.DBF"));
                    break;
                case InstallInfoModus.HisNotebook:
                    pListDateienExtra.Add(Path.Combine(strQuellVerzeichnisINI, "global.ini"));
                    break;
                default:
                    break;
            }

            // Extra files are copied under their bare file names, so a source file with the same
            // name as an earlier copy overwrites it in the work folder.
            foreach (string pDatei in pListDateienExtra)
            {
                if (File.Exists(pDatei))
                {
                    if (!bUpdateFlag || File.GetLastWriteTime(pDatei) >= dtUpdate_LastWriteTimeAb)
                    {
                        try
                        {
                            File.Copy(pDatei, Path.Combine(strInstallInfoPfad, Path.GetFileName(pDatei)), true);
                            listDateien.Add(Path.Combine(strInstallInfoPfad, Path.GetFileName(pDatei)));
                        }
                        catch
                        {
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Removes the work folder with all its contents. Returns false instead of throwing when
        /// deletion fails, for example because a file is still open, and true when the folder was
        /// already gone.
        /// </summary>
        private static bool InstallInfoDatenLoeschen(string strInstallInfoPfad)
        {
            try
            {
                if (Directory.Exists(strInstallInfoPfad))
                {
                    Directory.Delete(strInstallInfoPfad, true);
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Writes one INI section per program file found in the SCHUH folder and its DLL, DLL2 and
        /// net45 subfolders, recording the write time and product version. Example: "Foo.dll" in
        /// DLL\net45 becomes section "DLL_NET45_FOO.DLL".
        /// </summary>
        private static void VersionsinfoErzeugen(InstallInfoModus iModus, string strQuellVerzeichnisSCHUH, string strZielVerzeichnisINI)
        {
            // Parameter: strQuellVerzeichnisSCHUH = Schuh, strZielVerzeichnisINI = *USER + XChange
            string strINI = Path.Combine(strZielVerzeichnisINI, string.Format("{0}_Versionsinfo.ini", getPrefix(iModus)));
            // The old file is removed first so that it starts out fresh for this run. A failed
            // delete is ignored and writing goes on into the existing file.
            if (File.Exists(strINI))
            {
                try
                {
                    File.Delete(strINI);
                }
                catch
                {
                }
            }

            // Only ProductVersion is asked for here, so no file sizes are written for program
            // files.
            List<string> listAttribute = new List<string>();
            listAttribute.Add("ProductVersion");
            // EXEs in the SCHUH root get no section prefix. DLLs and EXEs in the same subfolder
            // share one prefix and are told apart only by their file names.
            DateiinfoErzeugen_schreibeINI(strINI, strQuellVerzeichnisSCHUH, "*.EXE", "", listAttribute);
            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL"), "*.DLL", "DLL_", listAttribute);
            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL"), "*.EXE", "DLL_", listAttribute);
            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL", "net45"), "*.DLL", "DLL_NET45_", listAttribute);
            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL", "net45"), "*.EXE", "DLL_NET45_", listAttribute);

            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL2"), "*.DLL", "DLL2_", listAttribute);
            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL2"), "*.EXE", "DLL2_", listAttribute);
            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL2", "net45"), "*.DLL", "DLL2_NET45_", listAttribute);
            DateiinfoErzeugen_schreibeINI(strINI, Path.Combine(strQuellVerzeichnisSCHUH, "DLL2", "net45"), "*.EXE", "DLL2_NET45_", listAttribute);
        }

        /// <summary>
        /// Records write time and byte size for each file in the DBF folder whose extension fits
        /// the "*.DB?" mask, such as DBF. Subfolders are not searched.
        /// </summary>
        public static void DBFInfoErzeugen(InstallInfoModus iModus, string strQuellVerzeichnisDBF, string strZielVerzeichnisINI)
        {
            // Parameter: strQuellVerzeichnisDBF = DBF (absolut), strZielVerzeichnisINI = *USER + XChange
            string strINI = Path.Combine(strZielVerzeichnisINI, string.Format("{0}_DBFInfo.ini", getPrefix(iModus)));
            if (File.Exists(strINI))
            {
                try
                {
                    File.Delete(strINI);
                }
                catch
                {
                }
            }

            List<string> listAttribute = new List<string>();
            listAttribute.Add("FileSizeBytes");
            // Sections use the bare upper-cased file name, so "mandant.dbf" becomes section
            // "MANDANT.DBF".
            DateiinfoErzeugen_schreibeINI(strINI, strQuellVerzeichnisDBF, "*.DB?", "", listAttribute);
        }

        /// <summary>
        /// Rebuilds the memo INI from the DBF folder. The conversion itself is done by
        /// AI_GlobaleFunktionenCS.convertMemoToINI after any old file is removed.
        /// </summary>
        private static void MemoinfoErzeugen(InstallInfoModus iModus, string strQuellVerzeichnisDBF, string strZielVerzeichnisINI)
        {
            // Parameter: strQuellVerzeichnisDBF = DBF (absolut), strZielVerzeichnisINI = *USER + XChange
            string strINI = Path.Combine(strZielVerzeichnisINI, string.Format("{0}_Memoinfo.ini", getPrefix(iModus)));
            if (File.Exists(strINI))
            {
                try
                {
                    File.Delete(strINI);
                }
                catch
                {
                }
            }

            AI_GlobaleFunktionenCS.convertMemoToINI(strQuellVerzeichnisDBF, strINI);
        }

        /// <summary>
        /// Shared writer for the version and DBF info. For each file matching strFileMask directly
        /// in strPfad it writes a section named strSectionPrefix plus the upper-cased file name,
        /// holding three write time formats and the optional attributes listed in listAttribute.
        /// </summary>
        private static void DateiinfoErzeugen_schreibeINI(string strVersionsinfoDatei, string strPfad, string strFileMask, string strSectionPrefix, List<string> listAttribute)
        {
            // A missing folder is a normal case, for example when there is no DLL2 folder, and
            // simply adds nothing.
            if (!Directory.Exists(strPfad))
            {
                return;
            }

            foreach (string strFile in Directory.GetFiles(strPfad, strFileMask))
            {
                string strSection = strSectionPrefix + Path.GetFileName(strFile).ToUpper();
                // Example: a write time of 5 March 2024 14:07:09 gives
                // LastWriteTime=20240305140709, LastWriteTime_Datum=05.03.2024 and
                // LastWriteTime_Zeit=14:07:09.
                MiroRoNET.SetIni(File.GetLastWriteTime(strFile).ToString("yyyyMMddHHmmss"), strSection, "LastWriteTime", strVersionsinfoDatei);
                MiroRoNET.SetIni(File.GetLastWriteTime(strFile).ToString("dd.MM.yyyy"), strSection, "LastWriteTime_Datum", strVersionsinfoDatei);
                MiroRoNET.SetIni(File.GetLastWriteTime(strFile).ToString("HH:mm:ss"), strSection, "LastWriteTime_Zeit", strVersionsinfoDatei);
                // Attributes are matched by exact name. Any other string in listAttribute is
                // ignored.
                if (listAttribute.Contains("ProductVersion"))
                {
                    MiroRoNET.SetIni(getProductVersionWithBuild(strFile), strSection, "ProductVersion", strVersionsinfoDatei);
                }
                if (listAttribute.Contains("FileSizeBytes"))
                {
                    MiroRoNET.SetIni(new FileInfo(strFile).Length.ToString(), strSection, "FileSizeBytes", strVersionsinfoDatei);
                }
            }
        }

        /// <summary>
        /// Builds the system info INI from scratch: first the HIS environment variables, then, for
        /// every mode except QuabeTra, the WMI values, the user and the installed .NET versions.
        /// </summary>
        public static void SysteminfoErzeugen(InstallInfoModus iModus, string strZielVerzeichnisINI)
        {
            // Parameter: strZielVerzeichnisINI = *USER + XChange
            string strINI = Path.Combine(strZielVerzeichnisINI, string.Format("{0}_Systeminfo.ini", getPrefix(iModus)));
            // Delete and recreate so that the following SetIni calls and the appended blank lines
            // start on an empty file. If the delete fails, the existing file is kept and written
            // into.
            if (File.Exists(strINI))
            {
                try
                {
                    File.Delete(strINI);
                }
                catch
                {
                }
            }
            if (!File.Exists(strINI))
            {
                FileStream fs1 = File.Create(strINI);
                fs1.Close();
            }

            // Environment variables are always written first, so section Umgebungsvariablen heads
            // the file.
            SysteminfoErzeugen_HIS(iModus, strINI);

            // Windows details are skipped for the QuabeTra mode. Only the environment variables are
            // written in that case.
            if (iModus != InstallInfoModus.QuabeTra)
            {
                SysteminfoErzeugen_Windows(iModus, strINI);
            }
        }

        private static void SysteminfoErzeugen_HIS(InstallInfoModus iModus, string strSysteminfoDatei)
        {
            string strSection = "Umgebungsvariablen";
            // An unset variable is stored as an empty value, so the key is always present in the
            // file.
            MiroRoNET.SetIni((Environment.GetEnvironmentVariable("HISASP") != null ? Environment.GetEnvironmentVariable("HISASP") : ""), strSection, "HISASP", strSysteminfoDatei);
            MiroRoNET.SetIni((Environment.GetEnvironmentVariable("HISASP2") != null ? Environment.GetEnvironmentVariable("HISASP2") : ""), strSection, "HISASP2", strSysteminfoDatei);
            MiroRoNET.SetIni((Environment.GetEnvironmentVariable("HISBLUVO") != null ? Environment.GetEnvironmentVariable("HISBLUVO") : ""), strSection, "HISBLUVO", strSysteminfoDatei);
        }

        /// <summary>
        /// Gathers machine details from WMI according to SysteminfoConfig.txt, or a built-in
        /// default, and then adds the user name, .NET Framework versions from the registry, and the
        /// .NET runtimes found on disk. Every WMI class is queried on its own and failures are
        /// swallowed per class or per attribute, so one bad entry does not stop the rest.
        /// </summary>
        private static void SysteminfoErzeugen_Windows(InstallInfoModus iModus, string strSysteminfoDatei)
        {
            // Keeps the classes in the order they first appear in the config, because the sorted
            // list below orders its keys alphabetically.
            List<string> listManagementClass = new List<string>();
            // Maps each WMI class to its attribute names without duplicates.
            SortedList<string, List<string>> sortlistManagementClassAttribute = new SortedList<string, List<string>>();
            // The config file is looked for next to the running executable.
            string strPfad = Path.Combine(System.Windows.Forms.Application.StartupPath, "SysteminfoConfig.txt");
            if (File.Exists(strPfad))
            {
                string strSysteminfoConfig = "";
                using (System.IO.StreamReader oReader = new System.IO.StreamReader(strPfad, System.Text.Encoding.Default))
                {
                    strSysteminfoConfig = oReader.ReadToEnd();
                    oReader.Close();
                }
                // Lines are split only on CRLF and blank lines are dropped. A file with bare LF
                // line endings is read as one single line.
                foreach (string strSysteminfoConfigZeile in strSysteminfoConfig.Split(new string[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries))
                {
                    // Lines without a semicolon are ignored.
                    if (strSysteminfoConfigZeile.IndexOf(";") > -1)
                    {
                        // Only the first semicolon splits, so "Win32_Processor;Name" gives class
                        // Win32_Processor and attribute Name, while "A;B;C" gives class A and
                        // attribute "B;C".
                        string strManagementClass = strSysteminfoConfigZeile.Substring(0, strSysteminfoConfigZeile.IndexOf(";"));
                        string strManagementClassAttribute = strSysteminfoConfigZeile.Substring(strSysteminfoConfigZeile.IndexOf(";") + 1);

                        // Repeated lines for the same class or attribute are merged, so each value
                        // is queried once.
                        if (!listManagementClass.Contains(strManagementClass))
                        {
                            listManagementClass.Add(strManagementClass);
                        }
                        if (!sortlistManagementClassAttribute.ContainsKey(strManagementClass))
                        {
                            sortlistManagementClassAttribute.Add(strManagementClass, new List<string>());
                        }
                        if (!sortlistManagementClassAttribute[strManagementClass].Contains(strManagementClassAttribute))
                        {
                            sortlistManagementClassAttribute[strManagementClass].Add(strManagementClassAttribute);
                        }
                    }
                }
            }
            else
            {
                // Default when no config file exists: Caption and Version of
                // Win32_OperatingSystem, and SystemType of Win32_ComputerSystem.
                string strManagementClass = "Win32_OperatingSystem";
                listManagementClass.Add(strManagementClass);
                sortlistManagementClassAttribute.Add(strManagementClass, new List<string>());
                sortlistManagementClassAttribute[strManagementClass].Add("Caption");
                sortlistManagementClassAttribute[strManagementClass].Add("Version");
                strManagementClass = "Win32_ComputerSystem";
                listManagementClass.Add(strManagementClass);
                sortlistManagementClassAttribute.Add(strManagementClass, new List<string>());
                sortlistManagementClassAttribute[strManagementClass].Add("SystemType");
            }

            foreach (string strManagementClass in listManagementClass)
            {
                try
                {
                    // The class name from the config is put straight into the WQL text. A query
                    // that fails is swallowed by the outer catch and that class is left out.
                    ManagementObjectSearcher objMOS_Temp = new ManagementObjectSearcher(string.Format("SELECT * FROM {0}", strManagementClass));
                    try
                    {
                        // Counts the instances of one class so that each gets its own section.
                        int iZähler = 1;
                        foreach (ManagementObject objMO in objMOS_Temp.Get())
                        {
                            // Example: two Win32_Processor instances give sections
                            // "Win32_Processor" and "Win32_Processor_2".
                            string strSection = strManagementClass + (iZähler > 1 ? "_" + iZähler.ToString() : "");
                            foreach (string strManagementClassAttribute in sortlistManagementClassAttribute[strManagementClass])
                            {
                                try
                                {
                                    // A property that exists but has no value is written as an
                                    // empty entry so the key still appears.
                                    if (objMO[strManagementClassAttribute] != null)
                                    {
                                        string strWert = objMO[strManagementClassAttribute].ToString();
                                        // Arrays report their type name from ToString, so string
                                        // arrays are joined instead, for example {"A","B"} becomes
                                        // "A, B". The last two characters remove the trailing ",
                                        // ".
                                        if (strWert == "System.String[]")
                                        {
                                            strWert = "";
                                            foreach (string strWertEinzeln in (string[])objMO[strManagementClassAttribute])
                                            {
                                                strWert += strWertEinzeln + ", ";
                                            }
                                            strWert = strWert.Substring(0, strWert.Length - 2);
                                        }
                                        else if (strWert == "System.UInt16[]")
                                        {
                                            // Same joining for ushort arrays, for example {3, 9}
                                            // becomes "3, 9".
                                            strWert = "";
                                            foreach (ushort strWertEinzeln in (ushort[])objMO[strManagementClassAttribute])
                                            {
                                                strWert += strWertEinzeln.ToString() + ", ";
                                            }
                                            strWert = strWert.Substring(0, strWert.Length - 2);
                                        }
                                        MiroRoNET.SetIni(strWert, strSection, strManagementClassAttribute, strSysteminfoDatei);
                                    }
                                    else
                                    {
                                        MiroRoNET.SetIni("", strSection, strManagementClassAttribute, strSysteminfoDatei);
                                    }
                                }
                                catch
                                {
                                    // Reading a property can throw, for example for a name the
                                    // class does not have. The marker text then shows the failure
                                    // in the INI instead of dropping the key.
                                    MiroRoNET.SetIni("FEHLER BEI AUSLESEN", strSection, strManagementClassAttribute, strSysteminfoDatei);
                                }
                            }
                            // Appends an empty line after each instance section by writing
                            // directly to the file in append mode.
                            using (System.IO.StreamWriter oWriter = new System.IO.StreamWriter(strSysteminfoDatei, true, System.Text.Encoding.Default))
                            {
                                oWriter.WriteLine("");
                                oWriter.Close();
                            }

                            iZähler += 1;
                        }
                    }
                    finally
                    {
                        if (objMOS_Temp != null) ((IDisposable)objMOS_Temp).Dispose();
                    }
                }
                catch
                {
                }
            }

            // Current user and domain go into section User, followed by a blank line.
            string strSection2 = "User";
            MiroRoNET.SetIni(Environment.UserName, strSection2, "UserName", strSysteminfoDatei);
            MiroRoNET.SetIni(Environment.UserDomainName, strSection2, "UserDomainName", strSysteminfoDatei);
            using (System.IO.StreamWriter oWriter = new System.IO.StreamWriter(strSysteminfoDatei, true, System.Text.Encoding.Default))
            {
                oWriter.WriteLine("");
                oWriter.Close();
            }

            // .NET Framework Versionen

            string strDotNetRegistry32;
            string strVersion;
            string strDotNetVersionName45plus = "";
            strDotNetRegistry32 = "";
            // On a 64-bit OS the registry paths go through Wow6432Node, so the 32-bit view of the
            // .NET Framework setup keys is read.
            if (Environment.Is64BitOperatingSystem)
            {
                strDotNetRegistry32 = @"Wow6432Node\";
            }
            // .NET Framework Version 1.0
            strSection2 = ".NETFramework";
            // Each Framework version key is read for its Install value. RegValue returns an empty
            // string when the key or value is missing, so absent versions are written as empty
            // entries.
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\.NETFramework\Policy\v1.0\3705", "Install");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version1.0", strSysteminfoDatei);
            // .NET Framework Version 1.1
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\NET Framework Setup\NDP" + @"\v1.1.4322", "Install");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version1.1", strSysteminfoDatei);
            // .NET Framework Version 2.0
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\NET Framework Setup\NDP" + @"\v2.0.50727", "Install");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version2.0", strSysteminfoDatei);
            // .NET Framework Version 3.0
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\NET Framework Setup\NDP" + @"\v3.0" + @"\Setup", "Install");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version3.0", strSysteminfoDatei);
            // .NET Framework Version 3.5
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\NET Framework Setup\NDP" + @"\v3.5", "Install");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version3.5", strSysteminfoDatei);
            // .NET Framework Version 4.0
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\NET Framework Setup\NDP" + @"\v4\Client", "Install");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version4.0_Client", strSysteminfoDatei);
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\NET Framework Setup\NDP" + @"\v4\Full", "Install");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version4.0_Full", strSysteminfoDatei);
            // The Release value of the v4\Full key is stored raw and then turned into a version
            // name below.
            strVersion = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, @"Software\" + strDotNetRegistry32 + @"Microsoft\NET Framework Setup\NDP" + @"\v4\Full", "Release");
            MiroRoNET.SetIni((strVersion == null ? "" : strVersion), strSection2, "Version4.5+_Release", strSysteminfoDatei);
            // Only a value that parses as an integer is mapped. Otherwise the name stays empty,
            // and it also stays empty when the number is below every threshold.
            if (strVersion != null && strVersion != "")
            {
                int iReleaseKey = 0;
                if (int.TryParse(strVersion, out iReleaseKey))
                {
                    // Thresholds are checked from the highest down and the first match wins.
                    // Example: Release 461814 fails the 533320 and 528040 checks and passes
                    // 461808, giving "4.7.2".
                    if (iReleaseKey >= 533320)
                    {
                        strDotNetVersionName45plus = "4.8.1 or later";
                    }
                    else if (iReleaseKey >= 528040)
                    {
                        strDotNetVersionName45plus = "4.8";
                    }
                    else if (iReleaseKey >= 461808)
                    {
                        strDotNetVersionName45plus = "4.7.2";
                    }
                    else if (iReleaseKey >= 461308)
                    {
                        strDotNetVersionName45plus = "4.7.1";
                    }
                    else if (iReleaseKey >= 460798)
                    {
                        strDotNetVersionName45plus = "4.7";
                    }
                    else if (iReleaseKey >= 394802) // .NET Framework 4.6.2
                    {
                        strDotNetVersionName45plus = "4.6.2";
                    }
                    else if (iReleaseKey >= 394254) // .NET Framework 4.6.1
                    {
                        strDotNetVersionName45plus = "4.6.1";
                    }
                    else if (iReleaseKey >= 393295) // .NET Framework 4.6
                    {
                        strDotNetVersionName45plus = "4.6";
                    }
                    else if (iReleaseKey >= 379893) // .NET Framework 4.5.2
                    {
                        strDotNetVersionName45plus = "4.5.2";
                    }
                    else if (iReleaseKey >= 378675) // .NET Framework 4.5.1
                    {
                        strDotNetVersionName45plus = "4.5.1";
                    }
                    else if (iReleaseKey >= 378389) // .NET Framework 4.5
                    {
                        strDotNetVersionName45plus = "4.5";
                    }
                }
            }
            // The name is also stored with underscores instead of dots, so "4.7.2" becomes
            // "4_7_2".
            MiroRoNET.SetIni(strDotNetVersionName45plus, strSection2, "Version4.5+_Name", strSysteminfoDatei);
            MiroRoNET.SetIni(strDotNetVersionName45plus.Replace(".", "_"), strSection2, "Version4.5+_Name_", strSysteminfoDatei);
            using (System.IO.StreamWriter oWriter = new System.IO.StreamWriter(strSysteminfoDatei, true, System.Text.Encoding.Default))
            {
                oWriter.WriteLine("");
                oWriter.Close();
            }

            // .NET Core Versionen
            strSection2 = ".NETRuntime";
            // From a 32-bit process on a 64-bit OS, ProgramFiles points to "Program Files (x86)".
            // Removing the suffix gives the native Program Files folder where the shared runtimes
            // are searched.
            string strDotNetCorePath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
            if (Environment.Is64BitOperatingSystem && strDotNetCorePath.EndsWith(" (x86)"))
            {
                strDotNetCorePath = strDotNetCorePath.Replace(" (x86)", "");
            }
            // Each runtime family is a subfolder of dotnet\shared, and each version is a subfolder
            // of that family.
            strDotNetCorePath = Path.Combine(strDotNetCorePath, "dotnet", "shared");
            if (Directory.Exists(strDotNetCorePath))
            {
                foreach (string strDotNetCoreNamePath in Directory.GetDirectories(strDotNetCorePath))
                {
                    string strDotNetCoreName = Path.GetFileName(strDotNetCoreNamePath);
                    // Only folders named "Microsoft.<name>.App" are used, and the section name is
                    // built from the middle part. Example: "Microsoft.NETCore.App" gives section
                    // ".NETRuntime_NETCore".
                    if (strDotNetCoreName.StartsWith("Microsoft.") && strDotNetCoreName.EndsWith(".App"))
                    {
                        strDotNetCoreName = strDotNetCoreName.Replace("Microsoft.", "").Replace(".App", "");
                        // The highest version overall and the highest version per major number are
                        // tracked separately. The folder order from GetDirectories is not assumed
                        // to be sorted.
                        Version verDotNetCoreNameLast = null;     // letzte Version ohne Major
                        SortedList<int, Version> sortlistDotNetCoreNameLast = new SortedList<int, Version>();   // letzte Version je Major
                        foreach (string strDotNetCoreVersionPath in Directory.GetDirectories(strDotNetCoreNamePath))
                        {
                            string strDotNetCoreVersion = Path.GetFileName(strDotNetCoreVersionPath);
                            try
                            {
                                {
                                    // Folder names that do not parse as a Version throw and are
                                    // skipped by the catch below.
                                    Version verDotNetCoreVersion = new Version(strDotNetCoreVersion);
                                    // A null placeholder marks a major number that has been seen
                                    // but not yet compared.
                                    if (!sortlistDotNetCoreNameLast.ContainsKey(verDotNetCoreVersion.Major))
                                    {
                                        sortlistDotNetCoreNameLast.Add(verDotNetCoreVersion.Major, null);
                                    }
                                    // Each time a higher version is found, the keys are
                                    // overwritten. Example: folders 6.0.25, 8.0.1 and 6.0.30 end
                                    // with Version=8.0.1 and Version_=8_0_1.
                                    if (verDotNetCoreNameLast == null || verDotNetCoreVersion.CompareTo(verDotNetCoreNameLast) > 0)
                                    {
                                        verDotNetCoreNameLast = verDotNetCoreVersion;
                                        MiroRoNET.SetIni(strDotNetCoreVersion, string.Format("{0}_{1}", strSection2, strDotNetCoreName), "Version", strSysteminfoDatei);
                                        MiroRoNET.SetIni(strDotNetCoreVersion.Replace(".", "_"), string.Format("{0}_{1}", strSection2, strDotNetCoreName), "Version_", strSysteminfoDatei);
                                    }
                                    // Per major number, the same example ends with Version6=6.0.30
                                    // and Version8=8.0.1, plus the underscore forms under
                                    // Version6_ and Version8_.
                                    if (sortlistDotNetCoreNameLast[verDotNetCoreVersion.Major] == null || verDotNetCoreVersion.CompareTo(sortlistDotNetCoreNameLast[verDotNetCoreVersion.Major]) > 0)
                                    {
                                        sortlistDotNetCoreNameLast[verDotNetCoreVersion.Major] = verDotNetCoreVersion;
                                        MiroRoNET.SetIni(strDotNetCoreVersion, string.Format("{0}_{1}", strSection2, strDotNetCoreName), string.Format("Version{0}", verDotNetCoreVersion.Major), strSysteminfoDatei);
                                        MiroRoNET.SetIni(strDotNetCoreVersion.Replace(".", "_"), string.Format("{0}_{1}", strSection2, strDotNetCoreName), string.Format("Version{0}_", verDotNetCoreVersion.Major), strSysteminfoDatei);
                                    }
                                }
                            }
                            catch
                            {
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Shortcut overload for callers that do not need the error text.
        /// </summary>
        private static string RegValue(Microsoft.Win32.RegistryHive oRegistryHive, string Key, string ValueName)
        {
            string strExceptionMessage = "";
            return RegValue(oRegistryHive, Key, ValueName, ref strExceptionMessage);
        }
        /// <summary>
        /// Reads one registry value as a string and returns an empty string when the key or value
        /// is missing or any step throws. strErrorInfo receives the exception message or a fixed
        /// note when nothing was found. It is expected to come in empty, because the fixed note is
        /// only set when it is still empty.
        /// </summary>
        private static string RegValue(Microsoft.Win32.RegistryHive oRegistryHive, string Key, string ValueName, ref string strErrorInfo)
        {
            Microsoft.Win32.RegistryKey objRegistry_Basis;
            Microsoft.Win32.RegistryKey objRegistry_SubKey = null;
            string strRetValue = "";

            // Maps the hive enum to the matching root key. An unlisted hive leaves the root null,
            // so OpenSubKey throws and the catch records the message.
            switch (oRegistryHive)
            {
                case Microsoft.Win32.RegistryHive.ClassesRoot:
                    objRegistry_Basis = Microsoft.Win32.Registry.ClassesRoot;
                    break;
                case Microsoft.Win32.RegistryHive.CurrentConfig:
                    objRegistry_Basis = Microsoft.Win32.Registry.CurrentConfig;
                    break;
                case Microsoft.Win32.RegistryHive.CurrentUser:
                    objRegistry_Basis = Microsoft.Win32.Registry.CurrentUser;
                    break;
                case Microsoft.Win32.RegistryHive.PerformanceData:
                    objRegistry_Basis = Microsoft.Win32.Registry.PerformanceData;
                    break;
                case Microsoft.Win32.RegistryHive.LocalMachine:
                    objRegistry_Basis = Microsoft.Win32.Registry.LocalMachine;
                    break;
                case Microsoft.Win32.RegistryHive.Users:
                    objRegistry_Basis = Microsoft.Win32.Registry.Users;
                    break;
                default:
                    objRegistry_Basis = null;
                    break;
            }

            try
            {
                // The subkey is opened read-only. A missing key returns null and leaves the result
                // empty.
                objRegistry_SubKey = objRegistry_Basis.OpenSubKey(Key);

                if (objRegistry_SubKey != null)
                {
                    // GetValue returns null for a missing value, so ToString throws and the result
                    // stays empty, with the exception message recorded as the error.
                    strRetValue = objRegistry_SubKey.GetValue(ValueName).ToString();
                }
            }
            catch (Exception ex)
            {
                strErrorInfo = ex.Message;
            }
            finally
            {
                // A missing key raises no exception, so this fills in the error text for that
                // case. The non-short-circuit & is fine here because both sides are plain
                // comparisons.
                if ((strErrorInfo == "") & (strRetValue == ""))
                {
                    strErrorInfo = "No value found for requested registry key";
                }
                // Only the opened subkey is closed. The root keys are shared static objects.
                if (objRegistry_SubKey != null) objRegistry_SubKey.Close();
            }

            return strRetValue;
        }

        /// <summary>
        /// Sends the given files to the cloud function for the mode. Files are embedded as Base64
        /// inside one JSON request that also carries the customer key and number and the machine
        /// name. Returns true only when the request succeeds and the parsed response has errorcode
        /// 0, and false for an unknown mode, no existing files or any failure.
        /// </summary>
        private static bool Senden_InstallInfo(InstallInfoModus iModus, List<string> listDateinamen, string strAIKundenkennung, string strAIKundenNummer)
        {
            bool bErgebnis = false;

            string strCloudFunktionName = "";
            string strExe_HIS = "";
            // The mode selects the cloud function name and the program file whose version is
            // reported as the user agent. QuabeTra and HisNotebook both use QuabeTra.exe.
            switch (iModus)
            {
                case InstallInfoModus.QuabeTra:
                    strCloudFunktionName = "installinfo_meldung_quabetra";
                    strExe_HIS = Path.Combine(TaldeVik.DBCode.GetSCHUH(), "QuabeTra.exe");
                    break;
                case InstallInfoModus.HisNotebook:
                    strCloudFunktionName = "installinfo_meldung_hisnotebook";
                    strExe_HIS = Path.Combine(TaldeVik.DBCode.GetSCHUH(), "QuabeTra.exe");
                    break;
                case InstallInfoModus.QuabeTraInvAufNotebook:
                    strCloudFunktionName = "installinfo_meldung_hiswininvaufnotebook";
                    strExe_HIS = Path.Combine(TaldeVik.DBCode.GetSCHUH(), "HisInvAuf.exe");
                    break;
                case InstallInfoModus.MeldeZaInvAufNotebook:
                    strCloudFunktionName = "installinfo_meldung_hiserpinvaufnotebook";
                    strExe_HIS = Path.Combine(TaldeVik.DBCode.GetSCHUH(), "MeldeZaInv.exe");
                    break;
                default:
                    // unbekannter InstallInfoModus
                    return false;
            }
            if (strCloudFunktionName == string.Empty)
            {
                return false;
            }

            // Liste der zu sendenden Dateien füllen
            List<HisCloudLib.AIIntern.Datei> listDateien = new List<HisCloudLib.AIIntern.Datei>();
            // Paths that no longer exist are skipped, so the request may carry fewer files than
            // were passed in.
            foreach (string strDateiname in listDateinamen)
            {
                if (File.Exists(strDateiname))
                {
                    HisCloudLib.AIIntern.Datei oDatei = new HisCloudLib.AIIntern.Datei();
                    oDatei.Dateiname = System.IO.Path.GetFileName(strDateiname);
                    // The whole file is read into memory and Base64 encoded, so the request size
                    // grows by about a third over the raw file size.
                    oDatei.Dateiinhalt_Base64 = Convert.ToBase64String(File.ReadAllBytes(strDateiname));
                    // A write time is attached only to plain files. A zip has just been created,
                    // so its own time says nothing about the data inside.
                    if (Path.GetExtension(strDateiname).ToUpper() != ".ZIP")
                    {
                        try
                        {
                            // Datei selber
                            oDatei.TimeStamp = new FileInfo(strDateiname).LastWriteTime.ToString("yyyyMMddHHmmss");
                        }
                        catch
                        {
                        }
                    }
                    listDateien.Add(oDatei);
                }
            }

            // With no readable files nothing is sent and false is returned.
            if (listDateien.Count > 0)
            {
                // JSON-Request erzeugen
                string strJSONRequest = "";
                Request_Meldung oRequest;
                // Each mode has its own request subclass of Request_Meldung. The common fields are
                // filled the same way for all of them.
                switch (iModus)
                {
                    case InstallInfoModus.QuabeTra:
                        oRequest = new Request_Meldung_HIS_WIN();
                        break;
                    case InstallInfoModus.HisNotebook:
                        oRequest = new Request_Meldung_HIS_Notebook();
                        break;
                    case InstallInfoModus.QuabeTraInvAufNotebook:
                        oRequest = new Request_Meldung_QUABETRA_InvAufNotebook();
                        break;
                    case InstallInfoModus.MeldeZaInvAufNotebook:
                        oRequest = new Request_Meldung_MELDEZA_InvAufNotebook();
                        break;
                    default:
                        // unbekannter InstallInfoModus
                        return false;
                }

                oRequest.AI_Kundenkennung = strAIKundenkennung;
                oRequest.AI_Kundennummer = strAIKundenNummer;
                oRequest.ClientName = Environment.MachineName;
                oRequest.Liste_Dateien = listDateien;
                // The request is serialized and then parsed again into a JObject, because
                // CloudRequest takes a JObject.
                strJSONRequest = JsonConvert.SerializeObject(oRequest, Formatting.None);
                if (strJSONRequest == string.Empty)
                {
                    return false;
                }

                // Cloud-Verbindung herstellen
                HisCloudLib.CloudConnection oDBA_CloudConnection = AI_CloudConnector_AIIntern.getEinstellungen_CloudConnector_AIIntern(MiroRoNET.GetIniGlobal("CloudConnector_AIIntern", "SysID_TEST_InstallInfo", ""));

                // übliche Angaben übergeben
                string strCloudRequestUserAgent = "";
                // When the program file is missing, an empty user agent is sent.
                if (File.Exists(strExe_HIS))
                {
                    // User agent looks like "<product version> / 2024-03-05", using the program
                    // file's write date.
                    strCloudRequestUserAgent = String.Format("{0} / {1}", getProductVersionWithBuild(strExe_HIS), (new FileInfo(strExe_HIS)).LastWriteTime.ToString("yyyy-MM-dd"));
                }

                string strJSONResult = "";
                string strFehlermeldung = "";
                // Errors from the cloud call and from parsing the response are logged with
                // force=true, so they show up even when debug logging is off.
                if (HisCloud.CloudRequest(oDBA_CloudConnection, strAIKundenkennung, strCloudRequestUserAgent, strCloudFunktionName, JObject.Parse(strJSONRequest), ref strJSONResult, ref strFehlermeldung))
                {
                    // Ergebnis
                    Response_Meldung oResponse;
                    try
                    {
                        // A response that cannot be deserialized counts as a failure.
                        oResponse = JsonConvert.DeserializeObject<Response_Meldung>(strJSONResult);
                    }
                    catch (Exception ex)
                    {
                        schreibeDebug("AI_InstallInfo.Senden_InstallInfo" + " / Fehler bei DeserializeObject: " + ex.ToString(), true);
                        oResponse = null;
                    }
                    if (oResponse != null)
                    {
                        // Success is judged only by errorcode being 0.
                        bErgebnis = oResponse.errorcode == 0;
                    }
                }
                else
                {
                    schreibeDebug("AI_InstallInfo.Senden_InstallInfo" + " / Fehler bei CloudRequest: " + strFehlermeldung, true);
                }
            }

            return bErgebnis;
        }

        /// <summary>
        /// The DBF path is joined with "XChange" by plain string addition, so it must already end
        /// with a separator. Example: "C:\Data\DBF\" gives "C:\Data\DBF\XChange\InstallInfo".
        /// </summary>
        private static string getInstallInfoPfad()
        {
            return System.IO.Path.Combine(TaldeVik.DBCode.GetDBF() + "XChange", "InstallInfo");
        }

        /// <summary>
        /// Writes to the TaldeVik.DBCode log only when debug is on or the caller forces it, which
        /// the error paths in Senden_InstallInfo do.
        /// </summary>
        private static void schreibeDebug(string strText, bool bForce = false)
        {
            if (bForce || m_bDebug)
            {
                TaldeVik.DBCode.Write_Prot(strText);
            }
        }

        public static string getProductVersionWithBuild(string strDatei)
        {
            string strRetVal = "";
            try
            {
                FileVersionInfo myFileVersionInfo = FileVersionInfo.GetVersionInfo(strDatei);
                strRetVal = myFileVersionInfo.ProductVersion;
                // Three conditions together mean exactly one dot: there is a dot, and the first
                // and the last dot are the same one.
                if (strRetVal != null && strRetVal.Contains('.') && strRetVal.IndexOf('.') == strRetVal.LastIndexOf('.'))
                {
                    strRetVal += "." + myFileVersionInfo.ProductBuildPart;
                }
            }
            catch
            {
            }
            return strRetVal;
        }
         
        /// <summary>
        /// Section name for the report timestamps in a USER folder's global.ini. The AIIntern flag
        /// adds the suffix "_AIIntern", giving a separate timestamp per channel.
        /// </summary>
        private static string getIniSection_InstallInfo(bool bAIIntern)
        {
            return "InstallInfo_Meldung" + (bAIIntern ? "_AIIntern" : "");
        }

        /// <summary>
        /// Example: QuabeTra gives "Timestamp_Meldung_HIS_WIN". An unknown mode gives
        /// "Timestamp_Meldung_".
        /// </summary>
        private static string getIniKey_InstallInfo_Timestamp_Meldung(InstallInfoModus iModus)
        {
            return string.Format("Timestamp_Meldung_{0}", getSuffix(iModus));
        }

        /// <summary>
        /// Stores the current time as the report timestamp for the mode in the given USER folder's
        /// global.ini.
        /// </summary>
        public static void setGlobalIni_InstallInfo_Meldung_TimeStamp(InstallInfoModus iModus, string strVerzeichnisUSER, bool bAIIntern = false)
        {
            setGlobalIni_InstallInfo_Meldung_TimeStamp(iModus, strVerzeichnisUSER, System.DateTime.Now, bAIIntern);
        }

        /// <summary>
        /// Writes the given time as yyyyMMddHHmmss, the same 14 character form the readers expect.
        /// </summary>
        public static void setGlobalIni_InstallInfo_Meldung_TimeStamp(InstallInfoModus iModus, string strVerzeichnisUSER, System.DateTime dtMeldung_TimeStamp, bool bAIIntern = false)
        {
            string strSection = getIniSection_InstallInfo(bAIIntern);
            string strKeyName = getIniKey_InstallInfo_Timestamp_Meldung(iModus);
            MiroRoNET.SetIni(dtMeldung_TimeStamp.ToString("yyyyMMddHHmmss"), strSection, strKeyName, Path.Combine(strVerzeichnisUSER, "global.ini"));
        }

        /// <summary>
        /// Reads back the stored report time for the mode from the USER folder's global.ini. A
        /// missing or malformed value gives DateTime.MinValue, which callers can treat as never
        /// reported.
        /// </summary>
        public static System.DateTime getGlobalIni_InstallInfo_Meldung_TimeStamp(InstallInfoModus iModus, string strVerzeichnisUSER, bool bAIIntern = false)
        {
            string strSection = getIniSection_InstallInfo(bAIIntern);
            string strKeyName = getIniKey_InstallInfo_Timestamp_Meldung(iModus);
            string strIni = MiroRoNET.GetIni(strSection, strKeyName, "", Path.Combine(strVerzeichnisUSER, "global.ini"));

            System.DateTime dt = DateTime.MinValue;
            // Same parsing rule as in InstallInfoErzeugenSenden: exactly 14 digits in the order
            // year, month, day, hour, minute, second. An invalid date is swallowed and gives
            // MinValue.
            if (strIni.Length == 14)
            {
                try
                {
                    dt = new System.DateTime(Convert.ToInt32(strIni.Substring(0, 4)), Convert.ToInt32(strIni.Substring(4, 2)), Convert.ToInt32(strIni.Substring(6, 2)), Convert.ToInt32(strIni.Substring(8, 2)), Convert.ToInt32(strIni.Substring(10, 2)), Convert.ToInt32(strIni.Substring(12, 2)));
                }
                catch
                {
                }
            }
            return dt;
        }

        #endregion

        #region "private Klassen"
        /// <summary>
        /// The mode decides the prefix, the suffix, which extra files are collected, whether
        /// Windows details are gathered, the request class and the cloud function. The numeric
        /// values 0 to 3 are fixed explicitly.
        /// </summary>
        public enum InstallInfoModus
        {
            QuabeTra = 0,
            HisNotebook = 1,
            QuabeTraInvAufNotebook = 2,
            MeldeZaInvAufNotebook = 3
        }
        #endregion
    }
}
