/*
 * Moves data reported by a cash register station into the central data. Settings and hardware
 * values are read from the station's INI and text files into a register object. TSE receipts and
 * DSFinV-K master-data history records are copied from the station's DBF files into shared
 * collection files, adding only keys not yet present, although a TSE receipt may also gain a
 * missing GEDRUCKT value. A separate pass keeps dated ELSTER history versions of company, branch
 * and register master data, writing a version when a value changed. Small helpers turn transfer
 * codes into display text, find a register's last closing date and judge hardware strings, and the
 * copy routines log each step to the given protocol file and report counts or negative error
 * codes.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections.Generic;


namespace MiroRo.Kasse
{
    /// <summary>
    /// All members are static and keep no state between calls. Every database handle a method
    /// creates is disposed before it returns, through a using block or a finally block. The
    /// routines that take a progress bar only touch it when it is not null.
    /// </summary>
    public static class Misc
    {
        /// <summary>
        /// setzt Übertragungsart in lesbaren Text um
        /// </summary>
        public static String getUebertragungsArtText(String strUebertragungsArt, int iSonstKasseArt, bool bMitKurzel = true)
        {
            // The prefix is the code plus the sub-number when that is above zero. For example,
            // ("S", 3) gives "S3 - " and ("I", 0) gives "I - ". With bMitKurzel false the prefix
            // is empty and only the text is returned.
            String strPraefix = bMitKurzel ? String.Format("{0}{1} - ", strUebertragungsArt, iSonstKasseArt > 0 ? iSonstKasseArt.ToString() : "") : "";
            // Matching is exact and case-sensitive, so "i" or " I" falls to the default branch. A
            // null code also reaches the default branch, because a switch on a null string matches
            // no case.
            switch (strUebertragungsArt)
            {
                case "I":
                    return strPraefix + "Internet";
                case "N":
                    return strPraefix + "Netzwerk";
                case "M":
                    return strPraefix + "Modem";
                case "D":
                    return strPraefix + "Diskette";
                case "E":
                    return strPraefix + "Cyvimex/dorraTor";
                case "S":
                    // Only code "S" uses the sub-number to pick its label; for every other known
                    // code the sub-number only shows up in the prefix.
                    switch (iSonstKasseArt)
                    {
                        case 1:
                            return strPraefix + "Sonstige (Syncor/Logware)";
                        case 2:
                            return strPraefix + "Sonstige (Alrovan Marktplatz)";
                        case 3:
                            return strPraefix + "Sonstige (Shopfair24)";
                        case 4:
                            return strPraefix + "Sonstige (Rieker24)";
                        case 5:
                            return strPraefix + "Sonstige (Elvarel Plentymarkets)";
                        case 6:
                            return strPraefix + "Sonstige (DALTETEC Plentymarkets)";
                        case 7:
                            return strPraefix + "Sonstige (R&S Tradebyte)";
                        case 99:
                            return strPraefix + "Sonstige (HIS-Standard)";
                        // Sub-numbers without a label, including 0 and negatives, are shown with
                        // their value inside the text. For example, 8 gives a text containing
                        // "UNBEKANNT (8".
                        default:
                            return strPraefix + String.Format("Sonstige (UNBEKANNT ({0})", iSonstKasseArt.ToString());
                    }

                // An unknown code repeats the code, and the sub-number when above zero, inside the
                // text. For example, ("X", 2) with the prefix gives "X2 - UNBEKANNT (X2)".
                default:
                    return strPraefix + String.Format("UNBEKANNT ({0}{1})", strUebertragungsArt, iSonstKasseArt > 0 ? iSonstKasseArt.ToString() : "");
            }
        }



        /// <summary>
        /// Copies values reported by the station in strQuellVerzeichnis into oKasse, reading up to
        /// four optional files in turn: the version file, HISKasse.ini, the system info file and
        /// HISKasse_KassenSichV.ini. Unless bVorhandeneDatenErsetzen is set, a value is only filled
        /// in where the register's current value is blank. A file that is missing is skipped, and
        /// of these only the missing version file is logged.
        /// </summary>
        public static void getDatenAusINIs(String strProtokollDatei, String strQuellVerzeichnis, ref MiroRo.Basisdaten.AI_Kasse oKasse, bool bVorhandeneDatenErsetzen)
        {
            // The register number is used as the file extension, so number 012 gives
            // HISKasse_Version.012 and HISKasse_Systeminfo.012.
            String strKasse = oKasse.getNummer();
            String strFilePath = System.IO.Path.Combine(strQuellVerzeichnis, "HISKasse_Version." + strKasse);
            if (File.Exists(strFilePath))
            {
                // With the replace flag off and a version already stored, the file is not even
                // opened and the stored version is kept.
                if (bVorhandeneDatenErsetzen || oKasse.getProgrammversionKasse().Trim() == String.Empty)
                {
                    using (System.IO.StreamReader oStreamReader = new System.IO.StreamReader(strFilePath))
                    {
                        // Only the first line is read. An empty file makes ReadLine return null,
                        // which becomes an empty string, so the blank check below skips it and
                        // nothing is logged.
                        String strRueckmeldeProgrammVersionKasse = (oStreamReader.ReadLine() ?? "").Trim();
                        oStreamReader.Close();
                        if (strRueckmeldeProgrammVersionKasse != String.Empty)
                        {
                            oKasse.setProgrammversionKasse(strRueckmeldeProgrammVersionKasse);
                            MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("Rückmeldung von Station: Programmversion HISKasse = " + strRueckmeldeProgrammVersionKasse, strProtokollDatei);
                        }
                    }
                }
            }
            else
            {
                MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("Keine Rückmeldung über Programmversion HISKasse", strProtokollDatei);
            }
            strFilePath = System.IO.Path.Combine(strQuellVerzeichnis, "HISKasse.ini");
            if (File.Exists(strFilePath))
            {
                if (bVorhandeneDatenErsetzen || oKasse.getAbfragestationFootFit().Trim() == String.Empty)
                {
                    // GetIni gets an empty default here, so a missing key and an empty value look
                    // the same. Both leave the current value untouched, because only a non-blank
                    // result is stored.
                    String strAbfragestationFootFit = MiroRoNET.GetIni("Kunden", "KundenNurFootFitFunktionen", "", strFilePath).Trim();
                    if (strAbfragestationFootFit != String.Empty)
                    {
                        oKasse.setAbfragestationFootFit(strAbfragestationFootFit);
                    }
                }
                // Each of the following settings is handled on its own in the same way: the
                // replace flag or a blank current value allows the read, and only a non-blank
                // result is written.
                if (bVorhandeneDatenErsetzen || oKasse.getAbfragestationFootFit_Lagerabfrage().Trim() == String.Empty)
                {
                    String strAbfragestationFootFitLa = MiroRoNET.GetIni("Kunden", "KundenNurFootFit_Lagerabfrage", "", strFilePath).Trim();
                    if (strAbfragestationFootFitLa != String.Empty)
                    {
                        oKasse.setAbfragestationFootFit_Lagerabfrage(strAbfragestationFootFitLa);
                    }
                }
                if (bVorhandeneDatenErsetzen || oKasse.getAbfragestationFootFit_BackOffice().Trim() == String.Empty)
                {
                    String strAbfragestationFootFitBO = MiroRoNET.GetIni("Kunden", "KundenNurFootFit_BackOffice", "", strFilePath).Trim();
                    if (strAbfragestationFootFitBO != String.Empty)
                    {
                        oKasse.setAbfragestationFootFit_BackOffice(strAbfragestationFootFitBO);
                    }
                }
                if (bVorhandeneDatenErsetzen || oKasse.getAbfragestationFootFit_Zeiterfassung().Trim() == String.Empty)
                {
                    String strAbfragestationFootFitZE = MiroRoNET.GetIni("Kunden", "KundenNurFootFit_Zeiterfassung", "", strFilePath).Trim();
                    if (strAbfragestationFootFitZE != String.Empty)
                    {
                        oKasse.setAbfragestationFootFit_Zeiterfassung(strAbfragestationFootFitZE);
                    }
                }
                if (bVorhandeneDatenErsetzen || oKasse.getAISerienNrKasse().Trim() == String.Empty)
                {
                    // The serial number and the policy value come from the InstallInfo section,
                    // while the four values before them come from the Kunden section.
                    String strAISerienNrKasse = MiroRoNET.GetIni("InstallInfo", "AISerienNrKasse", "", strFilePath).Trim();
                    if (strAISerienNrKasse != String.Empty)
                    {
                        oKasse.setAISerienNrKasse(strAISerienNrKasse);
                    }
                }
                if (bVorhandeneDatenErsetzen || oKasse.getKassenRichtlinie().Trim() == String.Empty)
                {
                    String strKassenRichtlinie = MiroRoNET.GetIni("InstallInfo", "Kassenrichtlinie", "", strFilePath).Trim();
                    if (strKassenRichtlinie != String.Empty)
                    {
                        oKasse.setKassenRichtlinie(strKassenRichtlinie);
                    }
                }
            }
            strFilePath = System.IO.Path.Combine(strQuellVerzeichnis, "HISKasse_Systeminfo." + strKasse);
            if (File.Exists(strFilePath))
            {
                // Set when either hardware value actually changes, so that the manual
                // manufacturer/model text can be reset afterwards.
                bool bRueckmeldungHardwareHersteller = false;
                if (bVorhandeneDatenErsetzen || oKasse.getHardwareHerstellerSysteminfo().Trim() == String.Empty)
                {
                    // "#" is the default so that an absent key can be told apart from an empty
                    // value. When the Hardware key is absent, the Win32_ComputerSystem section is
                    // tried instead.
                    String strComputerSystemManufacturer = MiroRoNET.GetIni("Hardware", "ComputerSystem_Manufacturer", "#", strFilePath).Trim();
                    if (strComputerSystemManufacturer == "#")
                    {
                        strComputerSystemManufacturer = MiroRoNET.GetIni("Win32_ComputerSystem", "Manufacturer", "#", strFilePath).Trim();
                    }
                    // A value equal to the current one after trimming is neither written nor
                    // flagged. An empty value that is present in the file does overwrite a
                    // non-empty current value when replacing is allowed.
                    if (strComputerSystemManufacturer != "#" && strComputerSystemManufacturer != oKasse.getHardwareHerstellerSysteminfo().Trim())
                    {
                        bRueckmeldungHardwareHersteller = true;
                        oKasse.setHardwareHerstellerSysteminfo(strComputerSystemManufacturer);
                    }
                }
                if (bVorhandeneDatenErsetzen || oKasse.getHardwareModellSysteminfo().Trim() == String.Empty)
                {
                    String strComputerSystemModell = MiroRoNET.GetIni("Hardware", "ComputerSystem_Modell", "#", strFilePath).Trim();
                    if (strComputerSystemModell == "#")
                    {
                        strComputerSystemModell = MiroRoNET.GetIni("Win32_ComputerSystem", "Model", "#", strFilePath).Trim();
                    }
                    if (strComputerSystemModell != "#" && strComputerSystemModell != oKasse.getHardwareModellSysteminfo().Trim())
                    {
                        bRueckmeldungHardwareHersteller = true;
                        oKasse.setHardwareModellSysteminfo(strComputerSystemModell);
                    }
                }
                // Either change invalidates the manual manufacturer/model text, which is reset to
                // empty. When neither value changed, the manual text is left as it is.
                if (bRueckmeldungHardwareHersteller)
                {
                    oKasse.setHardwareHerstellerModellManuell("");
                }
            }
            // The TSE block only runs when this file exists; otherwise the stored TSE ID and
            // serial number stay unchanged.
            strFilePath = System.IO.Path.Combine(strQuellVerzeichnis, "HISKasse_KassenSichV.ini");
            if (File.Exists(strFilePath))
            {
                // -1 marks a register without a known TSE, and it is the only value treated as
                // unset here.
                Int32 iTSEID = oKasse.getTSEID();
                String strTSESerienNr;
                if (bVorhandeneDatenErsetzen || iTSEID == -1)
                {
                    // The ID is reset to -1 before reading, so a missing, empty, non-numeric or
                    // negative TSEID entry stores -1. Zero and positive numbers are stored as
                    // read, so "7" stores 7 and "-3" stores -1.
                    iTSEID = -1;
                    string strTSEID = MiroRoNET.GetIni("TSE", "TSEID", "#", strFilePath).Trim();
                    Int32 iErmittelteTSEID;
                    if (strTSEID != "#" && strTSEID != String.Empty
                        && Int32.TryParse(strTSEID, out iErmittelteTSEID) && iErmittelteTSEID >= 0)
                    {
                        iTSEID = iErmittelteTSEID;
                    }
                    oKasse.setTSEID(iTSEID);
                }
                // Both values are read back from the register, so the steps below also work when
                // no read happened and the stored ID is used.
                iTSEID = oKasse.getTSEID();
                strTSESerienNr = oKasse.getTSESerienNr().Trim();

                // Only an ID above zero has a serial number section, named after the ID: ID 7
                // reads section TSE_7. An ID of 0 or -1 instead clears any stored serial number,
                // whatever the replace flag says.
                if (iTSEID > 0)
                {
                    if (bVorhandeneDatenErsetzen || strTSESerienNr == String.Empty)
                    {
                        strTSESerienNr = MiroRoNET.GetIni($"TSE_{iTSEID}", "SerienNrTSE_Base64", "#", strFilePath).Trim();
                        if (strTSESerienNr != "#" && strTSESerienNr != String.Empty)
                        {
                            oKasse.setTSESerienNr(strTSESerienNr);
                        }
                    }
                }
                else
                {
                    if (strTSESerienNr != String.Empty)
                    {
                        oKasse.setTSESerienNr("");
                    }
                }
            }
        }


        //
        // speichern TSE-Daten
        //
        public static Int32 speichereTSEBelege(String strProtokollDatei, String strQuellVerzeichnis, ref MiroRo.Basisdaten.AI_Kasse oKasse, ref ProgressBar oProgressBar)
        {
            // Copies the station file TSE_<register>.dbf into the shared TSE_SAMM file, keyed by
            // the register number plus the six-digit receipt number. The station file is opened
            // exclusively and only read. Returns the number of receipts added or updated, or 0
            // when nothing was new or the station file is empty. Errors give -1 for a missing
            // station file, -2 when it cannot be opened and -3 when TSE_SAMM cannot be opened.
            String strKasse = oKasse.getNummer();
            Int32 iTMP, iBelege = 0;
            bool bProgressBar = oProgressBar != null;
            String strFilePath = System.IO.Path.Combine(strQuellVerzeichnis, "TSE_" + strKasse + ".dbf");
            if (!File.Exists(strFilePath))
            {
                MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Kassen-Datei " + strFilePath + " nicht vorhanden: ", strProtokollDatei);
                return -1;
            }
            using (TaldeVik.DBDatei TSEDATEI = new TaldeVik.DBDatei())
            {
                if (TSEDATEI.OpenDatei(strFilePath, TaldeVik.DBDatei.EXCLUSIVE, false, false) == TaldeVik.DBCode.__r4success)
                {
                    if (TSEDATEI.recCount() > 0)
                    {
                        // The bar range is the record count, and each record number is used as the
                        // bar value, so this relies on record numbers staying within 0 to that
                        // count.
                        if (bProgressBar)
                        {
                            oProgressBar.Minimum = 0;
                            oProgressBar.Maximum = TSEDATEI.recCount();
                        }
                        //
                        // Sollten unter Netzwerk-Bedingungen nebenläufige Kassendaten-Transfers vorkommen, kann die temporäre Datei noch Daten enthalten und darf hier nicht gleich DELETE
                        //
                        using (TaldeVik.DBDatei TSESAMMEL = new TaldeVik.DBDatei("TSE_SAMM"))
                        {
                            // The collection file is opened by name with the index of the same
                            // name selected. It is not emptied, so records from other registers
                            // and earlier runs stay in it and take part in the duplicate check
                            // below.
                            if (TSESAMMEL.isValid() && TSESAMMEL.select("TSE_SAMM") == TaldeVik.DBCode.__r4success)
                            {
                                TSESAMMEL.SetAutoAZ(false);
                                TSEDATEI.top();
                                while (!TSEDATEI.eof())
                                {
                                    if (bProgressBar)
                                    {

                                        oProgressBar.Value = TSEDATEI.recNo();
                                        oProgressBar.Refresh();
                                    }

                                    // Deleted records and records whose NUMMER is zero or negative
                                    // are skipped without logging or counting. HISSkip must run
                                    // before continue, or the loop would stay on the same record
                                    // forever.
                                    if (TSEDATEI.deleted())
                                    {
                                        TSEDATEI.HISSkip();
                                        continue;
                                    }


                                    iTMP = TSEDATEI.GetInt("NUMMER");
                                    if (iTMP <= 0)
                                    {
                                        TSEDATEI.HISSkip();
                                        continue;
                                    }


                                    // Example seek key: register "012" and receipt 42 give
                                    // "012000042". D06 only pads, so a number above 999999 gives a
                                    // longer key.
                                    if (TSESAMMEL.HISSeek(strKasse + iTMP.ToString("D06")) != TaldeVik.DBCode.__r4success)
                                    {
                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Kasse " + strKasse + " Satz " + TSEDATEI.recNo().ToString() + " von " + TSEDATEI.recCount().ToString() + ": TSE-Beleg Nr " + iTMP.ToString(), strProtokollDatei);
                                        ++iBelege;
                                        // A new record is appended, then locked, filled from the
                                        // station record and unlocked, in that order.
                                        TSESAMMEL.NeuAppend();
                                        TSESAMMEL.HISLock();
                                        TSESAMMEL.copyRecordByField(TSEDATEI);
                                        TSESAMMEL.unlock();
                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Datensatz wurde gepeichert.", strProtokollDatei);
                                    }
                                    else if ((TSESAMMEL.GetTrim("GEDRUCKT") == string.Empty) && (TSEDATEI.GetTrim("GEDRUCKT") != string.Empty))
                                    {//Datensatz kann bereits wg Update vorhanden sein
                                        ++iBelege;
                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Kasse " + strKasse + " Satz " + TSEDATEI.recNo().ToString() + " von " + TSEDATEI.recCount().ToString() + ": TSE-Beleg Nr " + iTMP.ToString(), strProtokollDatei);
                                        TSESAMMEL.HISLock();
                                        TSESAMMEL.Put("GEDRUCKT", TSEDATEI.GetTrim("GEDRUCKT"));
                                        TSESAMMEL.unlock();
                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Datensatz wurde aktualisiert.", strProtokollDatei);
                                    }
                                    else
                                    {
                                        //ignoriere das TSE-Beleg somit wird die Kasse das Beleg nicht mehr melden
                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Kasse " + strKasse + " Satz " + TSEDATEI.recNo().ToString() + " von " + TSEDATEI.recCount().ToString() + " wurde nicht gepeichert, da bereits vorhanden.", strProtokollDatei);
                                    }
                                    TSEDATEI.HISSkip();
                                }
                                // The zero-count message is only written when the station file had
                                // records; an empty station file is logged separately and also
                                // returns 0.
                                if (iBelege == 0) MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Es wurden keine neuen TSE-Belege von der Kasse gemeldet.", strProtokollDatei);
                                // Flush and close happen only on this path. On the failure branch
                                // the using block disposes the handle.
                                TSESAMMEL.flush();
                                TSESAMMEL.close();
                            }
                            else
                            {
                                MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Sammel-Datei TSE_SAMM konnte nicht geöffnet werden. TSE-Belege können NICHT in Sammel-Datei umgespeichert werden", strProtokollDatei);
                                iBelege = -3;
                            }
                        }
                    }
                    else MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Es wurden keine TSE-Belege von der Kasse gemeldet.", strProtokollDatei);
                    // The station file is closed on every path where it was opened, whether or not
                    // anything was copied.
                    TSEDATEI.close();
                }
                else
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Kassen-Datei TSE_XXX konnte nicht geöffnet werden. TSE-Belege können NICHT in Sammel-Datei umgespeichert werden", strProtokollDatei);
                    iBelege = -2;
                }
            }
            return iBelege;
        }


        //
        // speichern DSFinV-K-Stammdatenhistorie (Filiale, Firmen, Kassen, TSE) 
        //
        public static Int32 speichereDSFinVKStammdatenHistorie(String strProtokollDatei, String strQuellVerzeichnis, ref MiroRo.Basisdaten.AI_Kasse oKasse, ref ProgressBar oProgressBar)
        {
            // Opens ABSCHLUS once with the ABSCHZNR index and passes that handle to the private
            // overload for four history files in a fixed order: branch, company, register, TSE.
            // Only positive results are added, so a missing or failing file contributes nothing
            // and the caller cannot tell which part failed. Returns the total of saved records,
            // and 0 when ABSCHLUS cannot be opened. Any exception ends the run and returns the
            // total reached so far.
            String strKasse = oKasse.getNummer();
            Int32 iTMP, iSaetze = 0;
            TaldeVik.DBDatei ABSCHLUS = null;
            try
            {
                ABSCHLUS = new TaldeVik.DBDatei("ABSCHLUS");
                if (ABSCHLUS.isValid() && ABSCHLUS.select("ABSCHZNR") == TaldeVik.DBCode.__r4success)
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("DSFinV-K-Stammdaten-Historie in Sammel-Dateien umspeichern - START Kasse " + strKasse, strProtokollDatei);

                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  DSFinV-K-Stammdaten-Historie (Filiale) umspeichern - START Kasse " + strKasse, strProtokollDatei);
                    iTMP = speichereDSFinVKStammdatenHistorie("DSHFL", strProtokollDatei, strQuellVerzeichnis, strKasse, ref oProgressBar, ref ABSCHLUS);
                    if (iTMP > 0) iSaetze += iTMP;

                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  DSFinV-K-Stammdaten-Historie (Firma) umspeichern - START Kasse " + strKasse, strProtokollDatei);
                    iTMP = speichereDSFinVKStammdatenHistorie("DSHFR", strProtokollDatei, strQuellVerzeichnis, strKasse, ref oProgressBar, ref ABSCHLUS);
                    if (iTMP > 0) iSaetze += iTMP;

                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  DSFinV-K-Stammdaten-Historie (Kasse) umspeichern - START Kasse " + strKasse, strProtokollDatei);
                    iTMP = speichereDSFinVKStammdatenHistorie("DSHKA", strProtokollDatei, strQuellVerzeichnis, strKasse, ref oProgressBar, ref ABSCHLUS);
                    if (iTMP > 0) iSaetze += iTMP;

                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  DSFinV-K-Stammdate-Historie (TSE) umspeichern - START Kasse " + strKasse, strProtokollDatei);
                    iTMP = speichereDSFinVKStammdatenHistorie("DSHTS", strProtokollDatei, strQuellVerzeichnis, strKasse, ref oProgressBar, ref ABSCHLUS);
                    if (iTMP > 0) iSaetze += iTMP;

                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("DSFinV-K-Stammdaten-Historie in Sammel-Dateien umspeichern - ENDE Kasse " + strKasse, strProtokollDatei);

                    // ABSCHLUS is closed here on success. The finally block closes it again only
                    // if isValid still reports it open, then disposes it in every case.
                    ABSCHLUS.close();
                }
                else
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Datei ABSCHLUS konnte nicht geöffnet werden. DSFinV-K-Stammdaten-Historien können NICHT in Sammel-Dateien umgespeichert werden", strProtokollDatei);
                }
            }
            catch
            {
            }
            finally
            {
                if (ABSCHLUS != null)
                {
                    if (ABSCHLUS.isValid())
                    {
                        ABSCHLUS.close();
                    }
                    ABSCHLUS.Dispose();
                }
            }
            return iSaetze;
        }
        /// <summary>
        /// Copies one station history file &lt;prefix&gt;&lt;register&gt;.dbf into the collection
        /// file &lt;prefix&gt;SAM; for example, prefix DSHKA and register 012 read DSHKA012.dbf
        /// into DSHKASAM. Returns the count of appended records, -1 for a missing station file, -2
        /// for an unknown prefix, -3 when the station file cannot be opened and -4 when the
        /// collection file cannot be opened. ABSCHLUS must already be open with its index selected;
        /// it is repositioned here but not closed.
        /// </summary>
        private static Int32 speichereDSFinVKStammdatenHistorie(String strKassenDateiPrefix, String strProtokollDatei, String strQuellVerzeichnis, String strKasse, ref ProgressBar oProgressBar, ref TaldeVik.DBDatei ABSCHLUS)
        {
            Int32 iSaetze = 0;
            String strTMP;
            String strKassenDateiBasisname = "";
            String strBezeichnung = "";
            String strSchluesselBezeichnung = "";
            // Uppercasing first makes the prefix case-insensitive for both the file name and the
            // switch. The missing-file check runs before the switch, so an unknown prefix only
            // yields -2 when its file exists.
            strKassenDateiPrefix = strKassenDateiPrefix.ToUpper();
            bool bProgressBar = oProgressBar != null;
            String strFilePath = System.IO.Path.Combine(strQuellVerzeichnis, strKassenDateiPrefix + strKasse + ".dbf");
            if (!File.Exists(strFilePath))
            {
                MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("   FEHLER: Kassen-Datei " + strFilePath + " nicht vorhanden: ", strProtokollDatei);
                return -1;
            }
            strKassenDateiBasisname = strKassenDateiPrefix + "SAM";

            // Apart from rejecting unknown prefixes, the switch only sets the log texts; the key
            // field is chosen again by prefix inside the loop.
            switch (strKassenDateiPrefix)
            {
                case "DSHFL":
                    strBezeichnung = "Filialen";
                    strSchluesselBezeichnung = "Z-Nr ab";
                    break;
                case "DSHFR":
                    strBezeichnung = "Firmen";
                    strSchluesselBezeichnung = "Z-Nr ab";
                    break;
                case "DSHKA":
                    strBezeichnung = "Kassen";
                    strSchluesselBezeichnung = "Z-Nr ab";
                    break;
                case "DSHTS":
                    strBezeichnung = "TSE";
                    strSchluesselBezeichnung = "Bon-ID ab";
                    break;
                default:
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Verarbeitung der Datei wird von dieser HIS-Version noch nicht unterstützt: " + strFilePath, strProtokollDatei);
                    return -2;
            }
            using (TaldeVik.DBDatei KASSENDATEI = new TaldeVik.DBDatei())
            {
                if (KASSENDATEI.OpenDatei(strFilePath, TaldeVik.DBDatei.EXCLUSIVE, false, false) == TaldeVik.DBCode.__r4success)
                {
                    if (KASSENDATEI.recCount() > 0)
                    {

                        if (bProgressBar)
                        {
                            oProgressBar.Minimum = 0;
                            oProgressBar.Maximum = KASSENDATEI.recCount();
                        }
                        //
                        // Sollten unter Netzwerk-Bedingungen nebenläufige Kassendaten-Transfers vorkommen, kann die temporäre Datei noch Daten enthalten und darf hier nicht gleich DELETE
                        //
                        using (TaldeVik.DBDatei KASSENSAMMELDATEI = new TaldeVik.DBDatei(strKassenDateiBasisname))
                        {
                            if (KASSENSAMMELDATEI.isValid() && KASSENSAMMELDATEI.select(strKassenDateiBasisname) == TaldeVik.DBCode.__r4success)
                            {
                                KASSENSAMMELDATEI.SetAutoAZ(false);
                                KASSENDATEI.top();
                                while (!KASSENDATEI.eof())
                                {
                                    if (bProgressBar)
                                    {

                                        oProgressBar.Value = KASSENDATEI.recNo();
                                        oProgressBar.Refresh();
                                    }

                                    if (KASSENDATEI.deleted())
                                    {
                                        KASSENDATEI.HISSkip();
                                        continue;
                                    }


                                    // The raw, untrimmed field value goes into the seek key and
                                    // the log, and trimming only serves the blank check below.
                                    if (strKassenDateiPrefix == "DSHTS")
                                    {
                                        strTMP = KASSENDATEI.GetStr("BON_ID_AB");
                                    }
                                    else
                                    {
                                        strTMP = KASSENDATEI.GetStr("Z_NR_AB");
                                    }
                                    if (strTMP.Trim() == String.Empty)
                                    {
                                        KASSENDATEI.HISSkip();
                                        continue;
                                    }

                                    if (KASSENSAMMELDATEI.HISSeek(strKasse + strTMP) != TaldeVik.DBCode.__r4success)
                                    {
                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Kasse " + strKasse + " Satz " + KASSENDATEI.recNo().ToString() + " von " + KASSENDATEI.recCount().ToString() + ": " + strSchluesselBezeichnung + " " + strTMP, strProtokollDatei);
                                        ++iSaetze;
                                        KASSENSAMMELDATEI.NeuAppend();
                                        KASSENSAMMELDATEI.HISLock();
                                        KASSENSAMMELDATEI.copyRecordByField(KASSENDATEI);
                                        // KASSE is written after the copy, so the collection
                                        // record carries the register number used in the seek key
                                        // whatever the station record held.
                                        KASSENSAMMELDATEI.Put("KASSE", strKasse);
                                        if (strKassenDateiPrefix == "DSHTS")
                                        {
                                            // A receipt date is only derived when the copied
                                            // station record brought none. It is derived from the
                                            // number after the slash in BON_ID_AB.
                                            if (KASSENSAMMELDATEI.GetTrim("BON_ID_DAT") == String.Empty)
                                            {
                                                Int32 iZNR = -1;
                                                // For example, "3/1250" gives 1250. A value without
                                                // a slash keeps -1, and a non-numeric tail such as
                                                // "3/x" is set back to -1. Zero or less is then
                                                // ignored by the check below.
                                                if (strTMP.Contains("/") && !Int32.TryParse(strTMP.Substring(strTMP.IndexOf("/") + 1), out iZNR)) iZNR = -1;
                                                if (iZNR > 0)
                                                {
                                                    bool bDatumOK = false;
                                                    // First choice is the date of the receipt with that
                                                    // number in TSE_SAMM, so receipts stored earlier by
                                                    // the TSE routine can supply it. The key is built
                                                    // the same way as there: register plus six digits.
                                                    using (TaldeVik.DBDatei TSESAMMEL = new TaldeVik.DBDatei("TSE_SAMM"))
                                                    {
                                                        if (TSESAMMEL.isValid() &&
                                                            TSESAMMEL.select("TSE_SAMM") == TaldeVik.DBCode.__r4success &&
                                                            TSESAMMEL.HISSeek(strKasse + iZNR.ToString("D06")) == TaldeVik.DBCode.__r4success)
                                                        {
                                                            KASSENSAMMELDATEI.Put("BON_ID_DAT", TSESAMMEL.GetDatum("DATUM").ToString("yyyyMMdd"));
                                                            bDatumOK = true;
                                                        }
                                                    }
                                                    // Otherwise this register's closing records are
                                                    // walked backwards from its last one, stopping at
                                                    // the start of the file or at another register. The
                                                    // first record whose VON to BIS range contains the
                                                    // number supplies DATUM; for example, VON 1200 and
                                                    // BIS 1300 cover 1250. If no range matches,
                                                    // BON_ID_DAT stays blank.
                                                    if (!bDatumOK)
                                                    {
                                                        ABSCHLUS.HISSeek(strKasse + "99999999");
                                                        ABSCHLUS.HISSkip(-1);
                                                        while (!ABSCHLUS.bof() && ABSCHLUS.GetStr("KASSE") == strKasse)
                                                        {
                                                            if (ABSCHLUS.GetInt("VON") <= iZNR && ABSCHLUS.GetInt("BIS") >= iZNR)
                                                            {
                                                                KASSENSAMMELDATEI.Put("BON_ID_DAT", ABSCHLUS.GetStr("DATUM"));
                                                                break;
                                                            }
                                                            ABSCHLUS.HISSkip(-1);
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        else
                                        {
                                            // For the other prefixes the date is looked up
                                            // directly in ABSCHLUS under the register plus the
                                            // same raw Z_NR_AB value. When there is no match,
                                            // Z_NR_DATUM stays blank.
                                            if (KASSENSAMMELDATEI.GetTrim("Z_NR_DATUM") == String.Empty && ABSCHLUS.HISSeek(strKasse + strTMP) == TaldeVik.DBCode.__r4success)
                                            {
                                                KASSENSAMMELDATEI.Put("Z_NR_DATUM", ABSCHLUS.GetStr("DATUM"));
                                            }
                                        }
                                        // The lock taken after the append is only released once
                                        // all derived fields are written, so the record is
                                        // completed under one lock.
                                        KASSENSAMMELDATEI.unlock();

                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Datensatz wurde gepeichert.", strProtokollDatei);
                                    }
                                    else
                                    {
                                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Kasse " + strKasse + " Satz " + KASSENDATEI.recNo().ToString() + " von " + KASSENDATEI.recCount().ToString() + " wurde nicht gepeichert, da bereits vorhanden.", strProtokollDatei);
                                    }
                                    KASSENDATEI.HISSkip();
                                }
                                if (iSaetze == 0) MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Es wurden keine neuen DSFinV-K-Stammdaten (" + strBezeichnung + ") von der Kasse gemeldet.", strProtokollDatei);
                                KASSENSAMMELDATEI.flush();
                                KASSENSAMMELDATEI.close();
                            }
                            else
                            {
                                MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("   FEHLER: Sammel-Datei " + strKassenDateiBasisname + " oder zugehöriger Index konnte nicht geoeffnet werden! DSFinV-K-Stammdaten (" + strBezeichnung + ") koennen NICHT in Sammel-Datei umgespeichert werden.", strProtokollDatei);
                                iSaetze = -4;
                            }
                        }
                    }
                    else MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Es wurden keine DSFinV-K-Stammdaten (" + strBezeichnung + ") von der Kasse gemeldet.", strProtokollDatei);
                    KASSENDATEI.close();
                }
                else
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Kassen-Datei " + strKassenDateiBasisname + " konnte nicht geoeffnet werden! DSFinV-K-Stammdaten (" + strBezeichnung + ") koennen NICHT in Sammel-Datei umgespeichert werden.", strProtokollDatei);
                    iSaetze = -3;
                }
            }
            return iSaetze;
        }


        //
        // schreiben ELSTER-Stammdatenhistorie (Filiale, Firmen, Kassen) 
        //
        public static Int32 schreibeELSTERStammdatenHistorie(String strProtokollDatei)
        {
            // Runs the history update for the company, branch and register source files in that
            // order. Returns the sum of their positive counts, and negative results are left out
            // of the sum.
            Int32 iSaetze = 0;
            Int32 iTMP;
            MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  ELSTER-Stammdaten-Historie (Firmen) schreiben - START", strProtokollDatei);
            iTMP = schreibeELSTERStammdatenHistorie("FIRMEN", strProtokollDatei);
            if (iTMP > 0) iSaetze += iTMP;

            MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  ELSTER-Stammdaten-Historie (Filialen) schreiben - START", strProtokollDatei);
            iTMP = schreibeELSTERStammdatenHistorie("FILIALEN", strProtokollDatei);
            if (iTMP > 0) iSaetze += iTMP;

            MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  ELSTER-Stammdaten-Historie (Kassen) schreiben - START", strProtokollDatei);
            iTMP = schreibeELSTERStammdatenHistorie("FILSTAT", strProtokollDatei);
            if (iTMP > 0) iSaetze += iTMP;

            return iSaetze;
        }
        /// <summary>
        /// Keeps a dated history of one master-data file. For every source record, the newest
        /// history record with the same main key is compared field by field. A version dated
        /// strDatumAb is written when something differs or when no version exists yet. Both files
        /// are taken from the directory that GetDBF returns. Returns the number of versions
        /// written, 0 for an empty source, or the negative code of the check that stopped the run,
        /// each of them logged.
        /// </summary>
        private static Int32 schreibeELSTERStammdatenHistorie(String strDateinameQuelle, String strProtokollDatei)
        {
            Int32 iSaetze = 0;
            String strKeyDatumAb = "DATUM_AB";
            String strKeyPruefdat = "PRUEFDAT";// optional

            TaldeVik.DBDatei QUELLDATEI = null;
            TaldeVik.DBDatei ISTDATEI = null;
            String strDateinameIst, strHauptschluessel;
            String strBezeichnung = "";

            String strDateinameQuelleClear = strDateinameQuelle.ToUpper();
            switch (strDateinameQuelleClear)
            {
                case "FIRMEN":
                    strDateinameIst = "ELSTHFIR";
                    strHauptschluessel = "NUMMER";
                    strBezeichnung = "Firmen";
                    break;
                case "FILIALEN":
                    strDateinameIst = "ELSTHFIL";
                    strHauptschluessel = "NUMMER";
                    strBezeichnung = "Filialen";
                    break;
                case "FILSTAT":
                    strDateinameIst = "ELSTHKAS";
                    strHauptschluessel = "KASSE";
                    strBezeichnung = "Kassen";
                    break;
                default:
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Verarbeitung der Datei wird von dieser HIS-Version noch nicht unterstützt: " + strDateinameQuelle, strProtokollDatei);
                    return -1;
            }

            DateTime oDatum;
            String strDatum;
            // From noon on, versions are dated the following day, and before noon the current day.
            // A run at 14:00 on day D gives D+1, and one at 09:00 gives D, both formatted as
            // yyyyMMdd.
            if (DateTime.Now.Hour >= 12)
            {
                oDatum = DateTime.Now;
                oDatum = oDatum.AddDays(1);
                strDatum = oDatum.ToString("yyyyMMdd");
            }
            else
            {
                oDatum = DateTime.Now;
                strDatum = oDatum.ToString("yyyyMMdd");
            }
            String strDatumAb = strDatum;


            try
            {
                // The file name is the source name as passed plus .DBF; the uppercased name is
                // only used for the switch above.
                String strFilePath = System.IO.Path.Combine(TaldeVik.DBCode.GetDBF(), strDateinameQuelle + ".DBF");
                if (!System.IO.File.Exists(strFilePath))
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Quell-Datei " + strFilePath + " nicht vorhanden. ELSTER-Stammdaten (" + strBezeichnung + ") koennen NICHT in Historien-Datei umgespeichert werden.", strProtokollDatei);
                    return -2;
                }
                String strFilePathIst = System.IO.Path.Combine(TaldeVik.DBCode.GetDBF(), strDateinameIst + ".DBF");
                if (!System.IO.File.Exists(strFilePathIst))
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Ziel-Datei " + strFilePathIst + " nicht vorhanden. ELSTER-Stammdaten (" + strBezeichnung + ") koennen NICHT in Historien-Datei umgespeichert werden.", strProtokollDatei);
                    return -3;
                }
                strHauptschluessel = strHauptschluessel.ToUpper();
                strKeyDatumAb = strKeyDatumAb.ToUpper();

                // select is called without an index name here, while the history file selects the
                // index named like the file. An empty source returns 0 before the history file is
                // opened.
                QUELLDATEI = new TaldeVik.DBDatei(strDateinameQuelle);
                if (!QUELLDATEI.isValid() || QUELLDATEI.select() != TaldeVik.DBCode.__r4success)
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Quell-Datei " + strFilePath + " konnte nicht geoeffnet werden. ELSTER-Stammdaten (" + strBezeichnung + ") koennen NICHT in Historien-Datei umgespeichert werden.", strProtokollDatei);
                    return -4;
                }
                if (QUELLDATEI.recCount() == 0)
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  Quell-Datei enthaellt keine Datensaetze. ", strProtokollDatei);
                    return 0;
                }
                ISTDATEI = new TaldeVik.DBDatei(strDateinameIst);
                if (!ISTDATEI.isValid() || ISTDATEI.select(strDateinameIst) != TaldeVik.DBCode.__r4success)
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Quell-Datei " + strFilePath + " oder zugehoeriger Index konnte nicht geoeffnet werden. ELSTER-Stammdaten (" + strBezeichnung + ") koennen NICHT in Historien-Datei umgespeichert werden.", strProtokollDatei);
                    return -6;
                }
                // Automatic AZ writing is off. After an append, SchreibeAZ is called explicitly,
                // while in-place updates write no AZ.
                ISTDATEI.SetAutoAZ(false);

                // Both field lists are keyed by uppercase name. The main key must exist in both
                // files and DATUM_AB in the history file, otherwise the run stops with -7, -8 or
                // -9.
                SortedList<String, Misc.DBFeldInfo> oSkQuell = getListeFeldnameDBFeldinfo(ref QUELLDATEI);
                if (!oSkQuell.ContainsKey(strHauptschluessel))
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Feld " + strHauptschluessel + " fehlt in Quell-Datei " + strFilePath + ". ELSTER-Stammdaten (" + strBezeichnung + ") koennen NICHT in Historien-Datei umgespeichert werden.", strProtokollDatei);
                    return -7;
                }
                SortedList<String, Misc.DBFeldInfo> oSkIst = getListeFeldnameDBFeldinfo(ref ISTDATEI);
                if (!oSkIst.ContainsKey(strHauptschluessel))
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Feld " + strHauptschluessel + " fehlt in Ziel-Datei " + strFilePathIst + ". ELSTER-Stammdaten (" + strBezeichnung + ") koennen NICHT in Historien-Datei umgespeichert werden.", strProtokollDatei);
                    return -8;
                }
                if (!oSkIst.ContainsKey(strKeyDatumAb))
                {
                    MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("  FEHLER: Feld " + strKeyDatumAb + " fehlt in Ziel-Datei " + strFilePathIst + ". ELSTER-Stammdaten (" + strBezeichnung + ") koennen NICHT in Historien-Datei umgespeichert werden.", strProtokollDatei);
                    return -9;
                }

                // PRUEFDAT is only written when it is a 14-character text field, which matches the
                // length of the yyyyMMddHHmmss stamp put into it below.
                bool bPruefdatVorhanden = oSkIst.ContainsKey(strKeyPruefdat) && oSkIst[strKeyPruefdat].FeldType == "C" && oSkIst[strKeyPruefdat].FeldLength == 14;
                QUELLDATEI.top();
                String strHS, strName;
                bool bSatzNaechsteVersionUngleichQuelle;

                while (!QUELLDATEI.eof())
                {
                    //skipDeleted
                    if (QUELLDATEI.deleted())
                    {
                        QUELLDATEI.skip();
                        continue;
                    }

                    strHS = QUELLDATEI.GetStr(strHauptschluessel);
                    if (strHS.Trim() == String.Empty)
                    {
                        QUELLDATEI.skip();
                        continue;
                    }
                    // The seek key is the main key followed by eight nines, and the code then
                    // steps back one record. The key check that follows decides whether that
                    // record belongs to this main key or counts as no existing version.
                    ISTDATEI.HISSeek(strHS + "99999999");
                    ISTDATEI.HISSkip(-1);

                    // Datenvergleich QUELLDATEI_Satz <-> HISDATEN_aktueller Satz
                    bSatzNaechsteVersionUngleichQuelle = (ISTDATEI.GetTrim(strHauptschluessel) != strHS.Trim());
                    // A missing version, or a step back onto another key's record, already counts
                    // as different, so the field comparison is skipped. Otherwise every history
                    // field that also exists in the source is compared, except the main key,
                    // DATUM_AB and PRUEFDAT.
                    if (!bSatzNaechsteVersionUngleichQuelle)
                    {
                        foreach (var item in oSkIst)
                        {
                            strName = item.Key;
                            if (strName == strHauptschluessel || strName == strKeyDatumAb || strName == strKeyPruefdat) continue;
                            if (!oSkQuell.ContainsKey(strName)) continue;
                            // Fields are compared by their type in the history file, and the loop
                            // stops at the first difference. Types other than D, N, L, M and C are
                            // passed over without changing the result.
                            switch (item.Value.FeldType)
                            {
                                case "D":
                                    bSatzNaechsteVersionUngleichQuelle = (ISTDATEI.GetDatum4(strName) != QUELLDATEI.GetDatum4(strName));
                                    break;
                                case "N":
                                    // Whole numbers compare as integers. With decimals, both sides
                                    // are first rounded to the history field's decimal count, so
                                    // with 2 decimals 1.004 and 1.0 count as equal.
                                    if (item.Value.FeldDecimals == 0)
                                        bSatzNaechsteVersionUngleichQuelle = (ISTDATEI.GetInt(strName) != QUELLDATEI.GetInt(strName));
                                    else
                                        bSatzNaechsteVersionUngleichQuelle = (Math.Round(ISTDATEI.GetDouble(strName), item.Value.FeldDecimals) != Math.Round(QUELLDATEI.GetDouble(strName), item.Value.FeldDecimals));
                                    break;
                                case "L":
                                    bSatzNaechsteVersionUngleichQuelle = (ISTDATEI.GetBool(strName) != QUELLDATEI.GetBool(strName));
                                    break;
                                case "M":
                                    bSatzNaechsteVersionUngleichQuelle = (ISTDATEI.GetTrim(strName) != QUELLDATEI.GetTrim(strName));
                                    break;
                                case "C":
                                    // Text is compared untrimmed after fitting the source to the
                                    // history field width. With width 5, "AB" becomes "AB   " and
                                    // "ABCDEFG" becomes "ABCDE", so a source value that differs
                                    // only past the width counts as equal.
                                    bSatzNaechsteVersionUngleichQuelle = (ISTDATEI.GetStr(strName) != QUELLDATEI.GetStr(strName).PadRight(item.Value.FeldLength).Substring(0, item.Value.FeldLength));
                                    break;
                                default:
                                    continue; // kann nicht vergleichen, Feld uebergehen
                            }
                            if (bSatzNaechsteVersionUngleichQuelle) break;
                        }
                    }
                    // An unchanged record is not counted. The only write is a fresh PRUEFDAT stamp
                    // on the current version, and only when that field is usable.
                    if (!bSatzNaechsteVersionUngleichQuelle)
                    {
                        if (bPruefdatVorhanden)
                        {
                            MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Keine Datenaenderung fuer Nummer " + strHS + ", es wird nur das Pruefdatum im aktuell gueltigen Datensatz aktualisiert", strProtokollDatei);
                            ISTDATEI.HISLock();
                            ISTDATEI.Put(strKeyPruefdat, DateTime.Now.ToString("yyyyMMddHHmmss"));
                            ISTDATEI.unlock();

                        }
                        QUELLDATEI.skip();
                        continue;

                    }

                    ++iSaetze;
                    // A new version is appended unless the newest version already has this key and
                    // the same DATUM_AB. A second change on the same date therefore overwrites
                    // that date's version instead of adding another.
                    if (ISTDATEI.GetStr(strHauptschluessel) != strHS || ISTDATEI.GetStr(strKeyDatumAb) != strDatumAb)
                    {
                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Datensatz fuer Nummer " + strHS + ", Datum ab " + MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strDatumAb) + " wird angelegt", strProtokollDatei);
                        // Key and date are written before the other fields. The record stays
                        // locked through the copy loop below until the single unlock after it.
                        ISTDATEI.NeuAppend();
                        ISTDATEI.HISLock();
                        ISTDATEI.Put(strHauptschluessel, strHS);
                        ISTDATEI.Put(strKeyDatumAb, strDatumAb);
                        ISTDATEI.SchreibeAZ();
                        ISTDATEI.flush();
                    }
                    else
                    {
                        MiroRo.Misc.AI_GlobaleFunktionenCS.schreibeProtokollDatei("    Datensatz fuer Nummer " + strHS + ", Datum ab " + MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DE(strDatumAb) + " wird aktualisiert", strProtokollDatei);
                        ISTDATEI.HISLock();
                    }

                    if (bPruefdatVorhanden)
                    {
                        ISTDATEI.Put(strKeyPruefdat, DateTime.Now.ToString("yyyyMMddHHmmss"));
                    }
                    // Every field present in both files is copied by type, except the main key and
                    // DATUM_AB. Fields of types other than D, N, L, M and C are not copied.
                    foreach (var item in oSkIst)
                    {
                        strName = item.Key;
                        if (strName == strHauptschluessel || strName == strKeyDatumAb) continue;
                        if (!oSkQuell.ContainsKey(strName)) continue;
                        switch (item.Value.FeldType)
                        {
                            case "D":
                                ISTDATEI.PutDatum(strName, QUELLDATEI.GetDatum(strName));
                                break;
                            case "N":
                                if (item.Value.FeldDecimals == 0)
                                    ISTDATEI.Put(strName, QUELLDATEI.GetInt(strName));
                                else
                                    ISTDATEI.Put(strName, QUELLDATEI.GetDouble(strName));
                                break;
                            case "L":
                                ISTDATEI.Put(strName, QUELLDATEI.GetBool(strName));
                                break;
                            case "M":
                                ISTDATEI.Put(strName, QUELLDATEI.GetTrim(strName));
                                break;
                            case "C":
                                ISTDATEI.Put(strName, QUELLDATEI.GetStr(strName));
                                break;
                        }
                    }
                    ISTDATEI.unlock();

                    QUELLDATEI.skip();
                }
            }
            catch
            {
            }
            finally
            {
                // On every exit, including the early returns and caught exceptions, any handle
                // still valid is closed and both handles are disposed.
                if (QUELLDATEI != null)
                {
                    if (QUELLDATEI.isValid())
                    {
                        QUELLDATEI.close();
                    }
                    QUELLDATEI.Dispose();
                }
                if (ISTDATEI != null)
                {
                    if (ISTDATEI.isValid())
                    {
                        ISTDATEI.close();
                    }
                    ISTDATEI.Dispose();
                }
            }
            return iSaetze;
        }


        /// <summary>
        /// Builds a name-to-metadata list for the fields 1 to numFields of an open file. Names are
        /// uppercased, the nine names listed below are left out, a repeated name keeps its first
        /// position, and fields with an empty type are skipped. Because SortedList orders by key,
        /// callers go through the fields alphabetically, not by position.
        /// </summary>
        private static SortedList<String, DBFeldInfo> getListeFeldnameDBFeldinfo(ref TaldeVik.DBDatei DATEI)
        {
            SortedList<String, DBFeldInfo> oRueckgabe = new SortedList<string, DBFeldInfo>();
            {
                int iAnzahlFelder = DATEI.numFields();
                String strFeldName, strFeldType;
                for (int ifeldnr = 1; ifeldnr <= iAnzahlFelder; ifeldnr++)
                {
                    strFeldName = DATEI.GetFeldName(ifeldnr, out strFeldType).ToUpper();
                    if (strFeldName == "AZ"
                        || strFeldName == "AZDAT"
                        || strFeldName == "AZZEIT"
                        || strFeldName == "ERFDAT"
                        || strFeldName == "ERFZEIT"
                        || strFeldName == "ERFBENUTZ"
                        || strFeldName == "AENDDAT"
                        || strFeldName == "AENDZEIT"
                        || strFeldName == "AENDBENUTZ") continue;
                    if (oRueckgabe.ContainsKey(strFeldName)) continue;
                    if (strFeldType == String.Empty) continue;
                    // The decimal count is only asked for numeric fields and is 0 for all others;
                    // the length is looked up by the uppercased name.
                    oRueckgabe.Add(strFeldName, new DBFeldInfo(ifeldnr,
                        strFeldName,
                        strFeldType,
                        DATEI.GetFeldLen(strFeldName),
                        strFeldType == "N" ? DATEI.GetFeldDecimals(strFeldName) : 0));
                }
            }
            return oRueckgabe;
        }

        //
        // Funktionen DBFeldinfo START
        //
        private class DBFeldInfo
        {
            /// <summary>
            /// Holds one field's 1-based position, uppercase name, one-letter type, length and
            /// decimal count. The ELSTER comparison and copy branch on FeldType and use FeldLength
            /// and FeldDecimals.
            /// </summary>
            public int FeldPos { get; set; }
            public string FeldName { get; set; } = "";
            public string FeldType { get; set; } = "";
            public int FeldLength { get; set; }
            public int FeldDecimals { get; set; }

            public DBFeldInfo(int iFeldPos, String strFeldName, String strFeldType, int iFeldLength, int iFeldDecimals)
            {
                FeldPos = iFeldPos;
                FeldName = strFeldName;
                FeldType = strFeldType;
                FeldLength = iFeldLength;
                FeldDecimals = iFeldDecimals;
            }
        }

        //
        // Funktionen DBFeldinfo ENDE
        //


        //
        // getter
        //
        public static bool getLetzterAbschlussDatumISO(String strKasseNr, out String strLetzterAbschlussDatumISO, String strFilialNr = "")
        {
            // Finds the DATUM of the newest closing record for a register by walking ABSCHLUS
            // backwards on the ABSCHNR index from the register's last entry. When strFilialNr is
            // given, only that branch's records count, and the first date exactly eight characters
            // long wins. Returns true only when such a date is found; an unopenable file, no match
            // or an exception before a match give false with an empty string.
            strLetzterAbschlussDatumISO = "";
            TaldeVik.DBDatei ABSCHLUSSDATEI = null;
            try
            {
                ABSCHLUSSDATEI = new TaldeVik.DBDatei("ABSCHLUS");
                if (!ABSCHLUSSDATEI.isValid()
                   || ABSCHLUSSDATEI.select("ABSCHNR") != TaldeVik.DBCode.__r4success) return false;

                // Register and branch are compared trimmed against the arguments as passed. So a
                // padded strKasseNr or strFilialNr matches no record and the method returns false.
                ABSCHLUSSDATEI.HISSeek(strKasseNr + "99999999");
                ABSCHLUSSDATEI.HISSkip(-1);
                String strDatumISO;
                while (!ABSCHLUSSDATEI.bof() && ABSCHLUSSDATEI.GetTrim("KASSE") == strKasseNr)
                {
                    if (strFilialNr == String.Empty || ABSCHLUSSDATEI.GetTrim("FILIALE") == strFilialNr)
                    {
                        strDatumISO = ABSCHLUSSDATEI.GetTrim("DATUM");
                        // Records with a blank date, or one that is not eight characters long, are
                        // passed over and the walk continues with the previous record.
                        if (strDatumISO.Length == 8)
                        {
                            strLetzterAbschlussDatumISO = strDatumISO;
                            break;
                        }
                    }
                    ABSCHLUSSDATEI.HISSkip(-1);
                }
            }
            catch
            {
            }
            finally
            {
                if (ABSCHLUSSDATEI != null)
                {
                    if (ABSCHLUSSDATEI.isValid())
                    {
                        ABSCHLUSSDATEI.close();
                    }
                    ABSCHLUSSDATEI.Dispose();
                }
            }
            return strLetzterAbschlussDatumISO != String.Empty;
        }


        //
        // Agenturverkauf
        //
        public static SortedList<String, String> getListeAgenturverkaufAIKundenKennung_InhaberFirma()
        {
            // A new list is built on every call, so callers may change it without affecting later
            // calls. The three entries are fixed in code and kept sorted by key.
            return new SortedList<string, string> { { "HDCMOE10", "02" }, { "WATRAT10", "01" }, { "ZOBNEU10", "01" } };
        }


        //
        // ELSTER / FiskV Hardware-Hersteller-Modell
        //
        public static bool HardwareInfoOK(String strHardwareInfo)
        {
            // The input is lowercased and trimmed first, and a null argument throws because
            // ToLower is called on it. Rejected are empty text, four exact placeholder strings,
            // any text containing "o.e.m" and any text starting with "parallels ". For example, "
            // OEM " fails while "OEM Board" passes.
            strHardwareInfo = strHardwareInfo.ToLower().Trim();
            return (strHardwareInfo != String.Empty &&
                    strHardwareInfo != "default string" &&
                    strHardwareInfo != "oem" &&
                    strHardwareInfo != "system manufacturer" &&
                    strHardwareInfo != "system product name" &&
                    !strHardwareInfo.Contains("o.e.m") &&
                    !strHardwareInfo.StartsWith("parallels "));
        }

        /// <summary>
        /// The system-info pair is used only when both values pass HardwareInfoOK, joined by one
        /// space and trimmed. Otherwise the trimmed manual text is returned, or an empty string
        /// when it is blank. For example, manufacturer "System manufacturer" with any model falls
        /// back to the manual text.
        /// </summary>
        public static String getHardwareHerstellerModell4Export(String strHardwareHerstellerSysteminfo, String strHardwareModellSysteminfo, String strHardwareHerstellerModellManuell)
        {
            if (HardwareInfoOK(strHardwareHerstellerSysteminfo) && HardwareInfoOK(strHardwareModellSysteminfo))
            {
                return (strHardwareHerstellerSysteminfo + " " + strHardwareModellSysteminfo).Trim();
            }
            return strHardwareHerstellerModellManuell.Trim() != String.Empty ? strHardwareHerstellerModellManuell.Trim() : "";
        }
    }
}
