/*
 * Loads and saves per-shop export settings kept in INI files. A replacement table for special
 * characters is built from a separate file in the user directory. E-mail and CSV transfer settings
 * are read into ref parameters or a settings object, and timestamps and FTP fingerprints are
 * written back. Shop values live in a section named "HISSHOP_" plus the shop number. Before
 * touching any key, most public methods replace an empty debug file name with the shop default and
 * resolve the INI path through GlobaleFunktionen; every int-returning method here returns 1 on all
 * paths.
 */
namespace VelnoVan
{
    public partial class AI_IShopExport : MiroRo.AI_Modell
    {
        #region Sonderzeichenersatz

        /// <summary>
        /// Builds up to three replacement tables, one each for Beschreibung, CustProperty and
        /// Fabrikbezeichnung. Each table maps a decoded character string to its replacement text
        /// and is keyed by entry number. A table stays null when the file is missing, the count is
        /// zero, or no entry for this shop enables that target. Example: with Anzahl=2 and Eintrag2
        /// having IShopNr "3, 5", shop "5" reads both entries, while shop "4" reads only Eintrag1,
        /// and only if Eintrag1 has an empty IShopNr.
        /// </summary>
        private static void LeseIni_Sonderzeichen(string strIShopNr,
            ref System.Collections.Generic.SortedList<int, System.Collections.Generic.KeyValuePair<string, string>> slistReplaceHTMLChars_Beschreibung,
            ref System.Collections.Generic.SortedList<int, System.Collections.Generic.KeyValuePair<string, string>> slistReplaceHTMLChars_CustProperty,
            ref System.Collections.Generic.SortedList<int, System.Collections.Generic.KeyValuePair<string, string>> slistReplaceHTMLChars_Fabrikbezeichnung)
        {
            // The outputs are reset first so the caller never keeps lists from an earlier call;
            // null means no replacements for that field.
            slistReplaceHTMLChars_Beschreibung = null;
            slistReplaceHTMLChars_CustProperty = null;
            slistReplaceHTMLChars_Fabrikbezeichnung = null;

            // The file name is appended directly to the string returned by GetUSER.
            string strPfad = TaldeVik.DBCode.GetUSER() + "HISSHOP_Sonderzeichen.ini";
            if (!System.IO.File.Exists(strPfad))
                return;

            // Anzahl >= 1
            int iAnzahl = MiroRo.MiroRoNET.GetIni("Allgemein", "Anzahl", 0, strPfad);
            // A negative count also reads nothing, because the loop below starts at 1.
            if (iAnzahl == 0)
                return;

            // Sections are named Eintrag1 to EintragN. The same i becomes the SortedList key, so
            // each key is unique per call, Add cannot hit a duplicate, and the tables keep file
            // order.
            for (int i = 1; i <= iAnzahl; i++)
            {
                string strEintrag = string.Format("Eintrag{0}", i);
                string strIShopNr_Eintrag = MiroRo.MiroRoNET.GetIni(strEintrag, "IShopNr", "", strPfad);
                // An entry with an empty IShopNr applies to every shop. Otherwise it is skipped
                // unless strIShopNr matches one of its comma-separated numbers.
                if ((strIShopNr_Eintrag != string.Empty) && (System.Array.IndexOf(System.Array.ConvertAll(strIShopNr_Eintrag.Split(new char[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries), x => x.Trim()), strIShopNr) < 0))
                {
                    continue;
                }

                string strHTML = MiroRo.MiroRoNET.GetIni(strEintrag, "HTML", "", strPfad);
                
                // Only values written as hex character references ending in ';' are used. Anything
                // else, including decimal "&#246;", is ignored without notice.
                if (strHTML != string.Empty && strHTML.StartsWith("&#x") && strHTML.EndsWith(";"))
                {
                    // All pieces are parsed into this list before any table is touched, so a parse
                    // error drops the entry from all three tables.
                    System.Collections.Generic.List<int> listHTML = new System.Collections.Generic.List<int>();
                    
                    try
                    {
                        // &#xF6;&#xFC;&#xEB;
                        // mehrere Zeichen
                        foreach (string strTemp in strHTML.Split(new char[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries))
                        {
                            // Pieces without the "&#x" prefix are skipped silently: "&#xF6;abc;"
                            // splits into "&#xF6" and "abc" and yields only 0xF6.
                            if (strTemp.StartsWith("&#x"))
                            {
                                // Each piece after splitting on ';' is hex digits after the "&#x"
                                // prefix, e.g. "&#xF6;&#xFC;" gives the code points 0xF6 and 0xFC.
                                // A value that is not valid hex throws and lands in the empty
                                // catch, so the whole entry is dropped.
                                listHTML.Add(int.Parse(strTemp.Substring(3).TrimEnd(new char[] { ';' }), System.Globalization.NumberStyles.HexNumber));
                            }
                        }

                        // HTML
                        strHTML = "";
                        // Each parsed number is cast to a char and appended, so "&#xF6;&#xFC;"
                        // becomes a two-character search string.
                        foreach (int integer in listHTML)
                        {
                            strHTML = strHTML + ((char)integer).ToString();
                        }

                        // Beschreibung
                        if (strHTML != string.Empty && MiroRo.MiroRoNET.GetIni(strEintrag, "BeschreibungErsetzen", 0, strPfad) == 1)
                        {
                            // Created on first use, so the table stays null unless at least one
                            // entry enables this target.
                            if (slistReplaceHTMLChars_Beschreibung == null)
                                slistReplaceHTMLChars_Beschreibung = new System.Collections.Generic.SortedList<int, System.Collections.Generic.KeyValuePair<string, string>>();
                            slistReplaceHTMLChars_Beschreibung.Add(i, new System.Collections.Generic.KeyValuePair<string, string>(strHTML, MiroRo.MiroRoNET.GetIni(strEintrag, "BeschreibungErsatz", "", strPfad)));
                        }

                        // CustProperty
                        if (strHTML != string.Empty && MiroRo.MiroRoNET.GetIni(strEintrag, "CustPropertyErsetzen", 0, strPfad) == 1)
                        {
                            if (slistReplaceHTMLChars_CustProperty == null)
                                slistReplaceHTMLChars_CustProperty = new System.Collections.Generic.SortedList<int, System.Collections.Generic.KeyValuePair<string, string>>();
                            slistReplaceHTMLChars_CustProperty.Add(i, new System.Collections.Generic.KeyValuePair<string, string>(strHTML, MiroRo.MiroRoNET.GetIni(strEintrag, "CustPropertyErsatz", "", strPfad)));
                        }

                        // Fabrikbezeichnung
                        if (strHTML != string.Empty && MiroRo.MiroRoNET.GetIni(strEintrag, "FabrikbezeichnungErsetzen", 0, strPfad) == 1)
                        {
                            if (slistReplaceHTMLChars_Fabrikbezeichnung == null)
                                slistReplaceHTMLChars_Fabrikbezeichnung = new System.Collections.Generic.SortedList<int, System.Collections.Generic.KeyValuePair<string, string>>();
                            slistReplaceHTMLChars_Fabrikbezeichnung.Add(i, new System.Collections.Generic.KeyValuePair<string, string>(strHTML, MiroRo.MiroRoNET.GetIni(strEintrag, "FabrikbezeichnungErsatz", "", strPfad)));
                        }
                    }
                    catch (System.Exception)
                    {
                    }
                }
            }
        }
        #endregion

        #region Erfolg/Fehler-E-Mail

        /// <summary>
        /// liest die Erfolg/Fehler-EMail-Einstellungen aus der in "HisIShop.ini" des Shop-Kürzels "strIShopNr" angegebenen ini-Datei "HisIShop.ini" aus.
        /// Wenn strIniDatei == "" ist, wird Standard-Datei (Arbeitsverzeichnis einer Anwendung + "HisIShop.ini") benutzt.
        /// </summary>
        /// <param name="strIShopNr"></param>
        /// <param name="strIniDatei"></param>
        /// <param name="iErfolgEMailSenden"></param>
        /// <param name="strErfolgEMailEmpfaenger"></param>
        /// <param name="strErfolgEMailKopie"></param>
        /// <param name="strErfolgEMailAbsender"></param>
        /// <param name="strErfolgEMailSMTPServer"></param>
        /// <param name="strErfolgEMailAnmeldename"></param>
        /// <param name="strErfolgEMailPasswort"></param>
        /// <param name="iErfolgEMailSMTPPort"></param>
        /// <param name="bErfolgEMailSMTPSSL"></param>
        /// <returns>Fehler, wenn Wert kleiner als 0</returns>
        public static int LeseIni_ErfolgFehlerEMail(string strIShopNr,
            string strDebugDatei,
            string strIniDatei,
            ref int iErfolgEMailSenden,
            ref int iFehlerEMailSenden,
            ref string strErfolgEMailEmpfaenger,
            ref string strErfolgEMailKopie,
            ref string strErfolgEMailAbsender,
            ref string strErfolgEMailSMTPServer,
            ref string strErfolgEMailAnmeldename,
            ref string strErfolgEMailPasswort,
            ref int iErfolgEMailSMTPPort,
            ref bool bErfolgEMailSMTPSSL)
        {
            // iRet is never changed below, so the method returns 1.
            int iRet = 1;

            // The debug file name must be resolved first because it is passed on to the INI path
            // lookup in the next step.
            if (strDebugDatei == System.String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

            string strEintrag = "HISSHOP_" + strIShopNr;

            iErfolgEMailSenden = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailSenden", 0, strIniDatei);
            // The default here is the ErfolgEMailSenden value just read, so this line must follow
            // it: a shop that sets only ErfolgEMailSenden=1 also gets 1 here.
            iFehlerEMailSenden = MiroRo.MiroRoNET.GetIni(strEintrag, "FehlerEMailSenden", iErfolgEMailSenden, strIniDatei);
            strErfolgEMailEmpfaenger = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailEmpfaenger", "", strIniDatei);
            strErfolgEMailKopie = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailKopie", "", strIniDatei);
            strErfolgEMailAbsender = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailAbsender", "", strIniDatei);
            strErfolgEMailSMTPServer = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailSMTPServer", "", strIniDatei);
            strErfolgEMailAnmeldename = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailAnmeldename", "", strIniDatei);
            strErfolgEMailPasswort = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailPasswort", "", strIniDatei);
            // A missing port comes back as the default 0.
            iErfolgEMailSMTPPort = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailSMTPPort", 0, strIniDatei);
            // Only the exact text "1" gives true; values such as "true" or "yes" give false.
            bErfolgEMailSMTPSSL = MiroRo.MiroRoNET.GetIni(strEintrag, "ErfolgEMailSMTPSSL", "0", strIniDatei) == "1";

            return iRet;
        }
        #endregion

        #region Einstellungen CSV-Export

        /// <summary>
        /// Copies the shop's CSV export settings from the CSV INI file into EinstellungenCSV, field
        /// by field. When StartMitBildKat is set, image categories are added to the existing
        /// listBildKategorien, so that list must already exist. The INI file is also rewritten in
        /// that case.
        /// </summary>
        public static int LeseIniCSV(string strIShopNr, ref AI_IShopEinstellungenCSV EinstellungenCSV, string strDebugDatei, string strIniDateiCSV)
        {
            int iRet = 1;

            if (strDebugDatei == System.String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            strIniDateiCSV = GlobaleFunktionen.getIniDatei_HisIShopCSV(strIniDateiCSV, strDebugDatei);
            

            string strEintrag = "HISSHOP_" + strIShopNr;

            // Flags read as text count as true only when the stored value is exactly "1".
            EinstellungenCSV.bAustauschNetz = MiroRo.MiroRoNET.GetIni(strEintrag, "AustauschNetz", "0", strIniDateiCSV) == "1";
            EinstellungenCSV.strNetzPfad    = MiroRo.MiroRoNET.GetIni(strEintrag, "NetzPfad", "", strIniDateiCSV);

            EinstellungenCSV.bAustauschFTP      = MiroRo.MiroRoNET.GetIni(strEintrag, "AustauschFTP", "0", strIniDateiCSV) == "1";
            // Convert.ToInt32 throws a FormatException when the stored text is not an integer, and
            // that exception ends the whole read.
            EinstellungenCSV.iFTPArt            = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strEintrag, "FTPArt", "0", strIniDateiCSV));
            EinstellungenCSV.strFTPServer       = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPServer", "", strIniDateiCSV);
            EinstellungenCSV.strFTPBenutzer     = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPBenutzer", "", strIniDateiCSV);
            EinstellungenCSV.strFTPPasswort     = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPPasswort", "", strIniDateiCSV);
            EinstellungenCSV.iPort              = System.Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strEintrag, "FTPPort", "0", strIniDateiCSV));
            // FTPPassiv, FTPRenameFile and FTPCheckUpload default to "1", so they stay on unless a
            // shop sets another value.
            EinstellungenCSV.bPassiv            = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPPassiv", "1", strIniDateiCSV) == "1";
            EinstellungenCSV.strFTPVerzeichnis  = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPVerzeichnis", "", strIniDateiCSV);
            EinstellungenCSV.strFTPDatenVerzeichnis  = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPDatenVerzeichnis", "", strIniDateiCSV);
            EinstellungenCSV.strFTPBilderVerzeichnis = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPBilderVerzeichnis", "", strIniDateiCSV);
            EinstellungenCSV.strFTPFingerprint  = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPFingerprint", "", strIniDateiCSV);
            // A missing timeout falls back to the value from MiroRo.AI_FTP.getStandardTimeOut.
            EinstellungenCSV.iFTPTimeout     = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPTimeout", MiroRo.AI_FTP.getStandardTimeOut(), strIniDateiCSV);

            EinstellungenCSV.strDateinameKomplettExport = MiroRo.MiroRoNET.GetIni(strEintrag, "DateinameKomplettExport", "", strIniDateiCSV);
            EinstellungenCSV.strDateinameUpdateExport = MiroRo.MiroRoNET.GetIni(strEintrag, "DateinameUpdateExport", "", strIniDateiCSV);
            EinstellungenCSV.bZipCSV = MiroRo.MiroRoNET.GetIni(strEintrag, "ZIP_CSV", "0", strIniDateiCSV) == "1";

            EinstellungenCSV.bFTPRenameFile = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPRenameFile", "1", strIniDateiCSV) == "1";
            EinstellungenCSV.bFTPCheckUpload = MiroRo.MiroRoNET.GetIni(strEintrag, "FTPCheckUpload", "1", strIniDateiCSV) == "1";

            EinstellungenCSV.bBilduebertragung = MiroRo.MiroRoNET.GetIni(strEintrag, "Bilduebertragung", "0", strIniDateiCSV) == "1";
            // A non-empty StartMitBildKat is converted once into an explicit category list. The
            // list is written back as BildKategorien and StartMitBildKat is cleared, so later
            // reads take the else branch. Example: "0" yields "0,1,2,3,4,5,6,7,8,9", and any other
            // non-empty value, such as "1", yields "1,2,3,4,5,6,7,8,9".
            string strStartMitBildKat = MiroRo.MiroRoNET.GetIni(strEintrag, "StartMitBildKat", "", strIniDateiCSV);
            if (strStartMitBildKat != string.Empty)
            {
                string strHilfe = "";
                if (strStartMitBildKat == "0")
                {
                    EinstellungenCSV.listBildKategorien.Add("0");
                    strHilfe += "0,";
                }
                for (int i = 1; i <= 9; i++)
                {
                    EinstellungenCSV.listBildKategorien.Add(i.ToString());
                    strHilfe += (i.ToString() + ",");
                }
                // Removes the trailing comma left by the loop.
                strHilfe = strHilfe.TrimEnd(new char[] { ',' });
                
                // SetIni takes value, section, key and file, in that order, unlike GetIni, which
                // takes section, key, default and file.
                MiroRo.MiroRoNET.SetIni("", strEintrag, "StartMitBildKat", strIniDateiCSV);
                MiroRo.MiroRoNET.SetIni(strHilfe, strEintrag, "BildKategorien", strIniDateiCSV);
            }
            else
            {
                // Empty pieces are dropped, but the pieces are not trimmed, so "1, 2" gives "1"
                // and " 2". A missing key gives an empty list.
                EinstellungenCSV.listBildKategorien = new System.Collections.Generic.List<string>(MiroRo.MiroRoNET.GetIni(strEintrag, "BildKategorien", "", strIniDateiCSV).Split(new char[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries));
            }
            EinstellungenCSV.bKompBildKatModus = MiroRo.MiroRoNET.GetIni(strEintrag, "KompBildKatModus", "0", strIniDateiCSV) == "1";
            EinstellungenCSV.bBildKat2Stellig = MiroRo.MiroRoNET.GetIni(strEintrag, "BildKat2Stellig", "0", strIniDateiCSV) == "1";
            // The field name differs from its INI key NurDefinierteBildformate.
            EinstellungenCSV.bNurDefinierteAufloesung = MiroRo.MiroRoNET.GetIni(strEintrag, "NurDefinierteBildformate", "0", strIniDateiCSV) == "1";

            return iRet;
        }

        #endregion

        #region Updatezeitstempel

        /// <summary>
        /// Records the start time of an export run. The value is a fourteen-digit string: a
        /// four-digit year, then two digits each for month, day, hour, minute and second. The keys
        /// written depend on iUpdateModus, and the optional "...Bei..." switches can suppress some
        /// writes.
        /// </summary>
        public static int schreibeINI_UpdateTimeStamp(string strIShopNr, System.DateTime dtTimeStampStart, string strDebugDatei, string strIniDatei, int iUpdateModus)
        {
            if (strDebugDatei == System.String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

            string strEintrag = "HISSHOP_" + strIShopNr;

            string strTimeStampStart = string.Format("{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}", dtTimeStampStart.Year, dtTimeStampStart.Month, dtTimeStampStart.Day, dtTimeStampStart.Hour, dtTimeStampStart.Minute, dtTimeStampStart.Second);

            // The modes are 0 for a full export, 1 for an update export and 2 for a stock-only
            // update; 3 only advances the stock timestamp. Any other value writes nothing and
            // still returns 1.
            switch (iUpdateModus)
            {
                case 0 : // Komplettexport
                    // This switch defaults to "1". The log line after it is written even when the
                    // switch is off and the timestamp stays unchanged.
                    if (MiroRo.MiroRoNET.GetIni(strEintrag, "UpdateTimeStampBeiKomplettexport", "1", strIniDatei) == "1")
                    {
                        MiroRo.MiroRoNET.SetIni(strTimeStampStart, strEintrag, "UpdateTimeStamp", strIniDatei);
                    }
                    TaldeVik.DBCode.Write_Prot(string.Format("UpdateTimeStamp NEU für Shop {0}: {1}", strIShopNr, strTimeStampStart), strDebugDatei, true);
                    
                    // The stock timestamp is advanced only when it already holds a value, so a
                    // full export never creates the key; only mode 2 writes it without that
                    // condition.
                    if (MiroRo.MiroRoNET.GetIni(strEintrag, "UpdateTimeStampBestandBeiKomplettexport", "1", strIniDatei) == "1" && MiroRo.MiroRoNET.GetIni(strEintrag, "UpdateTimeStampBestand", "", strIniDatei) != string.Empty)
                    {
                        MiroRo.MiroRoNET.SetIni(strTimeStampStart, strEintrag, "UpdateTimeStampBestand", strIniDatei);
                        TaldeVik.DBCode.Write_Prot(string.Format("UpdateTimeStamp (nur Bestand) NEU für Shop {0}: {1}", strIShopNr, strTimeStampStart), strDebugDatei, true);
                    }
                    break;
                case 1 : // Updateexport
                    // An update export always advances UpdateTimeStamp, with no switch to turn it
                    // off.
                    MiroRo.MiroRoNET.SetIni(strTimeStampStart, strEintrag, "UpdateTimeStamp", strIniDatei);
                    TaldeVik.DBCode.Write_Prot(string.Format("UpdateTimeStamp NEU für Shop {0}: {1}", strIShopNr, strTimeStampStart), strDebugDatei, true);
                    
                    if (MiroRo.MiroRoNET.GetIni(strEintrag, "UpdateTimeStampBestandBeiUpdatexport", "1", strIniDatei) == "1" && MiroRo.MiroRoNET.GetIni(strEintrag, "UpdateTimeStampBestand", "", strIniDatei) != string.Empty)
                    {
                        MiroRo.MiroRoNET.SetIni(strTimeStampStart, strEintrag, "UpdateTimeStampBestand", strIniDatei);
                        TaldeVik.DBCode.Write_Prot(string.Format("UpdateTimeStamp (nur Bestand) NEU für Shop {0}: {1}", strIShopNr, strTimeStampStart), strDebugDatei, true);
                    }
                    break;
                case 2 : // Bestandsupdateexport
                    // This write is unconditional and can create UpdateTimeStampBestand for a shop
                    // that never had it.
                    MiroRo.MiroRoNET.SetIni(strTimeStampStart, strEintrag, "UpdateTimeStampBestand", strIniDatei);
                    TaldeVik.DBCode.Write_Prot(string.Format("UpdateTimeStamp (nur Bestand) NEU für Shop {0}: {1}", strIShopNr, strTimeStampStart), strDebugDatei, true);
                    break;
                case 3:
                    // Mode 3 uses its own switch, keeps the same already-present rule, and writes
                    // no log line.
                    if (MiroRo.MiroRoNET.GetIni(strEintrag, "UpdateTimeStampBestandBeiKomplettexportBestand", "1", strIniDatei) == "1" && MiroRo.MiroRoNET.GetIni(strEintrag, "UpdateTimeStampBestand", "", strIniDatei) != string.Empty)
                    {
                        MiroRo.MiroRoNET.SetIni(strTimeStampStart, strEintrag, "UpdateTimeStampBestand", strIniDatei);
                    }                
                    break;
            }


            return 1;
        }
        #endregion

        #region FTPFingerprint

        /// <summary>
        /// Stores a fingerprint under a key chosen by FTP index. Index 0 writes FTPFingerprint,
        /// index 1 writes FTPFingerprint_2 and index 2 writes FTPFingerprint_3; negative indexes
        /// also write FTPFingerprint. No debug file name is passed to the path lookup.
        /// </summary>
        private static int schreibeINI_FTPFingerprint(string strIShopNr, int iIndexFTP, string strFTPFingerprint, string strIniDatei)
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");

            string strEintrag = "HISSHOP_" + strIShopNr;
            string strFTP = iIndexFTP > 0 ? string.Format("_{0}", iIndexFTP + 1) : "";

            // TrimEnd with an empty char array removes trailing white space before the value is
            // saved.
            MiroRo.MiroRoNET.SetIni(strFTPFingerprint.TrimEnd(new char[] { }), strEintrag, "FTPFingerprint" + strFTP, strIniDatei);

            return 1;
        }

        /// <summary>
        /// The CSV file keeps only one fingerprint per shop, so there is no index suffix here.
        /// </summary>
        private static int schreibeINI_FTPFingerprintCSV(string strIShopNr, string strFTPFingerprint, string strIniDateiCSV)
        {
            strIniDateiCSV = GlobaleFunktionen.getIniDatei_HisIShopCSV(strIniDateiCSV, "");

            string strEintrag = "HISSHOP_" + strIShopNr;

            MiroRo.MiroRoNET.SetIni(strFTPFingerprint.TrimEnd(new char[] { }), strEintrag, "FTPFingerprint", strIniDateiCSV);

            return 1;
        }

        /// <summary>
        /// Same write pattern as the other fingerprints, but into the ShoedexFTPFingerprint key of
        /// the HisIShop INI file.
        /// </summary>
        public static int schreibeINI_ShoedexFTPFingerprint(string strIShopNr, string strShoedexFTPFingerprint, string strIniDatei)
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");

            string strEintrag = "HISSHOP_" + strIShopNr;

            MiroRo.MiroRoNET.SetIni(strShoedexFTPFingerprint.TrimEnd(new char[] { }), strEintrag, "ShoedexFTPFingerprint", strIniDatei);

            return 1;
        }
        #endregion

        #region BackupXML Bereinigung
        /// <summary>
        /// Stores strTimeStamp in the shop section exactly as given, with no formatting, under
        /// BackupXML_BereiniungTimeStamp.
        /// </summary>
        public static int schreibeINI_BackupXML_BereiniungTimeStamp(string strIShopNr, string strTimeStamp, string strDebugDatei, string strIniDatei)
        {

            if (strDebugDatei == System.String.Empty)
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);

            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

            string strEintrag = "HISSHOP_" + strIShopNr;

            MiroRo.MiroRoNET.SetIni(strTimeStamp, strEintrag, "BackupXML_BereiniungTimeStamp", strIniDatei);

            return 1;
        }

        #endregion
    }
}
