/*
 * Holds the shared helpers of the ELSTER export: reason enums with their German display texts,
 * path and file-name builders for INI, log, backup and export folders, checks that decide whether
 * a till (Kasse) must be reported, and two routines that fill ELSTER data from till backups and
 * closing records. The path helpers join base folders from DBCode with fixed subfolders, create
 * directories on request and report the result through a bool and an out path. checkKasseMeldungJN
 * collects every reason against reporting into a sorted list, and getInfoTextELSTERDatenAS uses it
 * to render the per-till info text. checkELSTERDeltaExport compares the last export with the
 * current data, stores the outcome as time stamps in AI_ELSTER_Settings and, in auto mode, passes
 * a notification mail to sendeEMail. The only static state is the lazily read cut-off date and the
 * public highlight colours.
 */
using System;
using System.Collections.Generic;
using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Kasse;
using MiroRo.Misc;
using HisUsr;
using MidaVik;
using HISForm.Tools;
namespace MiroRo.ELSTER
{
    /// <summary>
    /// Every member is static, so nothing is instantiated and the fields below are shared by the
    /// whole process.
    /// </summary>
    public static class Misc
    {
		/// <summary>
		/// File name only; getIniDatei, getIniDateiBenutzer and getIniDateiArbeitsplatz each join
		/// it to a different base folder, so the same name can exist in three places.
		/// </summary>
		private const string s_strIniDatei = "HisELSTERExport.ini";

        /// <summary>
        /// Cache for the cut-off date, null until checkKasseMeldungJN first reads it from the INI
        /// file; it is not read again afterwards, so a changed INI value takes effect only in a new
        /// process.
        /// </summary>
        private static string s_strMeldungN_AusserbetriebnahmeBisDatumISO = null;

        /// <summary>
        /// Colours for the MeldungN, MeldungJ_OK and MeldungJ_Fehler states; they are writable
        /// fields, not constants, so any code can change them for the whole process.
        /// </summary>
        public static System.Drawing.Color s_Farbe_MeldungN = System.Drawing.Color.LightYellow;
        public static System.Drawing.Color s_Farbe_MeldungJ_OK = System.Drawing.Color.LightGreen;
        public static System.Drawing.Color s_Farbe_MeldungJ_Fehler = System.Drawing.Color.LightPink;

        #region >> Enums + Defaults
		/// <summary>
		/// Keine and UNDEFINIERT share the value 0 with LEER, so all three are the same enum value
		/// and getExportJ_Grund4BemerkungAutoText returns an empty string for each of them.
		/// </summary>
		public enum ELSTER_ExportJ_Grund4BemerkungAuto 
            { LEER = 0   
            , Aenderungsmeldung = 10   
            , Bruttomeldung = 11   
            , Anmeldung = 20   
            , Abmeldung = 30   
            , Keine = LEER
            , UNDEFINIERT = LEER
            };

		/// <summary>
		/// Values are grouped in tens (0-1, 10-11, 20-22, 30); getExportJ_GrundText maps each one
		/// to a German label, and any integer cast to this type without a member falls to its
		/// default text.
		/// </summary>
		public enum ELSTER_ExportJ_Grund 
                               {  KomplettExport = 0
                                , ErstExportFiliale = 1
                                , DatenAenderung = 10
                                , BruttoMeldung = 11
                                , AnschaffungAS = 20
                                , InbetriebnahmeAS = 21
                                , InbetriebnahmeTSE = 22
                                , AusserbetriebnahmeAS = 30
        }

		/// <summary>
		/// Reasons for not exporting; getExportN_GrundText supplies the label for each value.
		/// </summary>
		public enum ELSTER_ExportN_Grund 
                               {  KeineMeldungBS = 0                 
                                , KeineMeldungAS = 1                  
                                , KeineDatenAenderung = 10            
                                , AusserbetriebnahmeASBereitsGemeldet = 20   
                                };

		/// <summary>
		/// Reasons collected by checkKasseMeldungJN, where this enum is the key of a SortedList, so
		/// each reason appears at most once per check and the list is ordered by these numeric
		/// values.
		/// </summary>
		public enum ELSTER_MeldungN_Grund 
                               {  PruefungNichtErfolgreich = 0       
                                , KasseIstAbfragestation = 1          
                                , KasseIstSonstKasse = 2              
                                , AusserbetriebnahmeVorMeldefrist = 10

                                , FirmaUngueltig = 20                 
                                , AbwFirmaUngueltig = 21              
                                , FilialeUngueltig = 30               
                                , FilialeLandUnbekannt = 31           
                                , FilialeLandNichtDE = 32             
                                , EinlagerungFilialeUngueltig = 40    
                                , EinlagerungFilialeLandUnbekannt = 41
                                , EinlagerungFilialeLandNichtDE = 42  
                                };
        #endregion
        #region TextErmittlung
        //
		// Infotexte
		//
        public static string getMeldungN_GrundText(ELSTER_MeldungN_Grund iMeldungN_Grund, string strInfo1 = "", string strInfo2 = "")
		{
            // strInfo1 and strInfo2 fill the placeholders of the formatted texts, and cases
            // without placeholders ignore them. Example: FilialeLandNichtDE with "003" and "AT"
            // gives "Sitz/Land der Filiale 003 NICHT in Deutschland (Land = AT)." FirmaUngueltig
            // and AbwFirmaUngueltig have no case here and return "MeldungN_Grund" followed by the
            // enum name.
            switch (iMeldungN_Grund)
            {
                case ELSTER_MeldungN_Grund.PruefungNichtErfolgreich:
                    return "UNBEKANNT - Es konnte nicht geprueft werden, ob die Kasse gemeldet werden muss.";

                case ELSTER_MeldungN_Grund.KasseIstAbfragestation:
                    return "Kasse ist Abfragestation.";

                case ELSTER_MeldungN_Grund.KasseIstSonstKasse:
                    return "Kasse ist \"Sonst. Kasse\" zur Verbuchung von Plattformverkäufen.";

                case ELSTER_MeldungN_Grund.AusserbetriebnahmeVorMeldefrist:
                    return string.Format("Außerbetriebnahmedatum {0} VOR Start der Übergangsfrist für Erst-Meldung.", strInfo1);

                case ELSTER_MeldungN_Grund.FilialeUngueltig:
                    return string.Format("Filiale {0} unbekannt.", strInfo1);

                case ELSTER_MeldungN_Grund.FilialeLandUnbekannt:
                    return string.Format("Sitz/Land der Filiale {0} konnte nicht ermittelt werden.", strInfo1);

                case ELSTER_MeldungN_Grund.FilialeLandNichtDE:
                    return string.Format("Sitz/Land der Filiale {0} NICHT in Deutschland (Land = {1}).", strInfo1, strInfo2);

                case ELSTER_MeldungN_Grund.EinlagerungFilialeUngueltig:
                    return string.Format("Einlagerungsfiliale {0} unbekannt.", strInfo1);

                case ELSTER_MeldungN_Grund.EinlagerungFilialeLandUnbekannt:
                    return string.Format("Sitz/Land der Einlagerungsfiliale {0} konnte nicht ermittelt werden.", strInfo1);

                case ELSTER_MeldungN_Grund.EinlagerungFilialeLandNichtDE:
                    return string.Format("Sitz/Land der Einlagerungsfiliale {0} NICHT in Deutschland (Land = {1}).", strInfo1, strInfo2);

                default:
                    // The default also catches integers cast to the enum that match no member;
                    // ToString then yields the plain number.
                    return "MeldungN_Grund " + iMeldungN_Grund.ToString();
            }
        }

		public static string getExportJ_GrundText(ELSTER_ExportJ_Grund iExportJ_Grund)
		{
			// Pure mapping with no side effects; a value without a case returns "ExportJGrund"
			// plus its ToString.
			switch (iExportJ_Grund)
			{
				case ELSTER_ExportJ_Grund.KomplettExport:
					return "Komplett-Export";

				case ELSTER_ExportJ_Grund.ErstExportFiliale:
					return "Erst-Export dieser Filiale/Firma";

				case ELSTER_ExportJ_Grund.BruttoMeldung:
					return "Meldung wegen Brutto-Methode";

				case ELSTER_ExportJ_Grund.AnschaffungAS:
					return "Meldung Anschaffung eAs";

				case ELSTER_ExportJ_Grund.InbetriebnahmeAS:
					return "Meldung Inbetriebnahme eAs";

                case ELSTER_ExportJ_Grund.InbetriebnahmeTSE:
                    return "Meldung Inbetriebnahme TSE";

                case ELSTER_ExportJ_Grund.AusserbetriebnahmeAS:
					return "Meldung Außerbetriebnahme eAs";

				case ELSTER_ExportJ_Grund.DatenAenderung:
                    return "Meldung Datenänderung";

				default:
					return "ExportJGrund " + iExportJ_Grund.ToString();
			}
		}

		public static string getExportN_GrundText(ELSTER_ExportN_Grund iExportN_Grund)
		{
            // Same pattern for the not-exported reasons; the default text starts with
            // "MeldungNGrund" followed by the value's name.
            switch (iExportN_Grund)
            {
                case ELSTER_ExportN_Grund.KeineMeldungBS:
                    return "Betriebsstaette muss nicht gemeldet werden";

                case ELSTER_ExportN_Grund.KeineMeldungAS:
                    return "eAs / Kasse muss nicht gemeldet werden";

                case ELSTER_ExportN_Grund.KeineDatenAenderung:
                    return "KEINE Datenänderung";

                case ELSTER_ExportN_Grund.AusserbetriebnahmeASBereitsGemeldet:
                    return "Außerbetriebnahme bereits gemeldet.";

                default:
                    return "MeldungNGrund " + iExportN_Grund.ToString();
            }
        }

        public static string getExportJ_Grund4BemerkungAutoText(ELSTER_ExportJ_Grund4BemerkungAuto iExportJ_Grund4BemerkungAuto)
        {
            // Each listed reason gets the prefix "Grund: "; LEER and its aliases take the default
            // branch, so the result is either "" or a full "Grund: ..." phrase.
            string strGrund = "Grund: ";
            switch (iExportJ_Grund4BemerkungAuto)
            {
                case ELSTER_ExportJ_Grund4BemerkungAuto.Aenderungsmeldung:
                    return strGrund + "Änderungsmeldung";

                case ELSTER_ExportJ_Grund4BemerkungAuto.Bruttomeldung:
                    return strGrund + "Bruttomeldung";

                case ELSTER_ExportJ_Grund4BemerkungAuto.Anmeldung:
                    return strGrund + "Anmeldung";

                case ELSTER_ExportJ_Grund4BemerkungAuto.Abmeldung:
                    return strGrund + "Abmeldung";

                default:
                    return "";
            }
        }

		// Infotexte
		#endregion
        #region Pfadermittlung
        //
		// Pfadermittlung
		//
		public static string getIniDatei()
        {
            // Settings file in the folder from DBCode.GetUSER(); checkKasseMeldungJN,
            // ELSTERSonderfunktionenOK, checkELSTERStartCenterHinweisJN and checkELSTERDeltaExport
            // all read from this one path.
            return System.IO.Path.Combine(DBCode.GetUSER(), s_strIniDatei);
        }

        public static string getIniDateiBenutzer()
        {
            // The folder comes from the current USR_HisMandant instance cast to USR_User; the
            // explicit cast throws InvalidCastException if that instance is not a USR_User.
            USR_HisMandant oHisMandant = USR_HisMandant.Exemplar();
            USR_User oUser = (USR_User)oHisMandant;
            return System.IO.Path.Combine(oUser.GetPfad(), s_strIniDatei);
        }

        public static string getIniDateiArbeitsplatz()
		{
            // Only the base folder, DBCode.GetARBEITSPLATZ(), differs from getIniDatei.
            return System.IO.Path.Combine(DBCode.GetARBEITSPLATZ(), s_strIniDatei);
		}

        public static string getProtokollDatei()
        {
            // Builds GetSCHUH()\Debug\ELSTERExport\ELSTERExport_<value>.txt with the value from
            // getELSTERNowDatumISO(false), so every call that gets the same value writes to the
            // same log file.
            string strProtokollDatei = System.IO.Path.Combine(DBCode.GetSCHUH(), "Debug", "ELSTERExport", "ELSTERExport_" + AI_ELSTER_Settings.getELSTERNowDatumISO(false) + ".txt");
            if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(strProtokollDatei)))
			{
                // A failed CreateDirectory is ignored and the path is still returned, so a later
                // write to this log file can fail because its folder is missing.
                try
                {
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(strProtokollDatei));
                }
                catch
                { }
            }
            return strProtokollDatei;
        }

        public static bool getELSTERExportBackupPfadIntern(string strExportID, out string strELSTERExportBackupPfadIntern, bool bCreateDirectory)
        {
            // Wrappers that fix bIntern: this one ends in the "Intern" subfolder, the next in
            // "exportiert", both below XChange\BackupELSTERExport\<ExportID> in the DBF folder.
            return getELSTERExportBackupPfad(strExportID, true, out strELSTERExportBackupPfadIntern, bCreateDirectory);
        }

        public static bool getELSTERExportBackupPfadExporiert(string strExportID, out string strELSTERExportBackupPfadExportiert, bool bCreateDirectory)
        {
            return getELSTERExportBackupPfad(strExportID, false, out strELSTERExportBackupPfadExportiert, bCreateDirectory);
        }

        private static bool getELSTERExportBackupPfad(string strExportID, bool bIntern, out string strELSTERExportBackupPfad, bool bCreateDirectory)
        {
            // Example: strExportID "X" with bIntern true gives
            // <DBF>\XChange\BackupELSTERExport\X\Intern.
            strELSTERExportBackupPfad = System.IO.Path.Combine(DBCode.GetDBF(), "XChange", "BackupELSTERExport", strExportID, bIntern ? "Intern" : "exportiert");
            // The folder is created only when it is missing and bCreateDirectory is true;
            // otherwise the existing state is just checked below.
            if (!System.IO.Directory.Exists(strELSTERExportBackupPfad) & bCreateDirectory)
            {
                try
                {
                    System.IO.Directory.CreateDirectory(strELSTERExportBackupPfad);
                }
                catch
                { 
                    // On a creation exception the method returns false but leaves the computed
                    // path in the out parameter; only the check below clears it.
                    return false; 
                }
            }
            // This check covers both a false bCreateDirectory and a folder that still does not
            // exist; the out path is then set to "", so a false result without an exception always
            // comes with an empty path.
            if (!System.IO.Directory.Exists(strELSTERExportBackupPfad))
            {
                strELSTERExportBackupPfad = "";
                return false;
            }

            // true means the folder existed when it was checked.
            return true;
        }

        public static string getExportIDNow()
        {
            // The format yyyyMMdd_HHmmss yields a 15-character ID that sorts chronologically as
            // text and is based on AI_ELSTER_Settings.getELSTERNow().
            return AI_ELSTER_Settings.getELSTERNow().ToString("yyyyMMdd_HHmmss");
        }

        public static string getExportVerzeichnis4ID(string strExportID)
        {
            // Example: ID "X" gives "ELSTERExport_X"; the 13-character prefix is counted by
            // getExportPfadMaxLaenge through this method.
            return string.Format("ELSTERExport_{0}", strExportID);
        }

       public static bool getELSTERExportPfad4ID(string strExportID, string strExportPfad, out string strELSTERExportPfad4ID, bool bCreateDirectory)
		{
            // Same create-and-verify steps as getELSTERExportBackupPfad, but below the caller's
            // strExportPfad; the out path is "" whenever the folder is missing after the check.
            strELSTERExportPfad4ID = System.IO.Path.Combine(strExportPfad, getExportVerzeichnis4ID(strExportID));
            if (!System.IO.Directory.Exists(strELSTERExportPfad4ID) & bCreateDirectory)
			{
                try
                {
                    System.IO.Directory.CreateDirectory(strELSTERExportPfad4ID);
                }
                catch
                {
                    // As in the backup variant, the out path keeps its value when CreateDirectory
                    // throws.
                    return false;
                }
			}
            if (!System.IO.Directory.Exists(strELSTERExportPfad4ID))
			{
                strELSTERExportPfad4ID = "";
                return false;
            }

            return true;
        }
        #endregion
        public static string getDateinameXMLDatei(string strExportID, string strStNr, string strFirmaNr, string strFilialeNr, List<string> listKassenNr, bool bIntern, bool bAenderungStNrAbmeldung)
        {
            // Example: bIntern true, ID "X", empty strStNr, firm "01", branch "003", tills "001"
            // and "002" give "ELSTERIntern_X_Fir_01_Fil_003_Kas_001_002.xml"; a non-empty strStNr
            // replaces "Fir_01" with "EStNr_" plus the tax number, and bAenderungStNrAbmeldung
            // inserts "_AendStNrAbmeld" right after the ID. A null strStNr counts as non-empty
            // here and gives "EStNr_" with nothing after it; a null listKassenNr makes string.Join
            // throw.
            return string.Format("ELSTER{0}_{1}{2}_{3}_{4}_Fil_{5}_Kas_{6}.xml"
                                , bIntern ? "Intern" : ""
                                , strExportID
                                , bAenderungStNrAbmeldung ? "_AendStNrAbmeld" : ""
                                , strStNr != string.Empty ? "EStNr" : "Fir"
                                , strStNr != string.Empty ? strStNr : strFirmaNr
                                , strFilialeNr
                                , string.Join("_", listKassenNr));
        }
        public static int getExportPfadMaxLaenge(int iDateinameMaxLaenge, string strExportID = "")
        {
			// An empty strExportID is replaced by the current export ID; only its length matters,
			// and getExportIDNow always yields 15 characters.
			if (strExportID == string.Empty)
			{
                strExportID = getExportIDNow();
            }
            // Example: iDateinameMaxLaenge 100 and a 15-character ID give 259 - 100 - 28 - 2 = 129
            // characters left for the export base path, since "ELSTERExport_" plus the ID is 28
            // characters.
            return 259            // Max Verzeichnislaenge ohne Schutzzeichen 260-1
                - iDateinameMaxLaenge
                - getExportVerzeichnis4ID(strExportID).Length - 2;  // Exportverzeichnis + Trennzeichen + Terminator
        }

        #region SICHERUNGLEGACY und BACKUPRESET
        public static void ermittleELSTERDatenAusSicherungKasseZIPs(string strProtokollDatei, List<string> listKassen)
        {
            // listKasseZip maps a till number to the best time stamp seen so far, and
            // listKasseZEntpackt maps the same key to the matching ZIP path; both are always
            // updated together.
            SortedList<string, string> listKasseZip = new SortedList<string, string>();
            SortedList<string, string> listKasseZEntpackt = new SortedList<string, string>();

            // Both patterns search only the top level of XChange\BackupKasse; GetFiles throws if
            // that folder does not exist, and because this runs before the try block, that
            // exception reaches the caller.
            string[] arrZips = System.IO.Directory.GetFiles(System.IO.Path.Combine(DBCode.GetDBF(), "XChange", "BackupKasse"), "Sicherung_Kasse*.zip", System.IO.SearchOption.TopDirectoryOnly);
            string[] arrResetZips = System.IO.Directory.GetFiles(System.IO.Path.Combine(DBCode.GetDBF(), "XChange", "BackupKasse"), "BackupReset_Kasse*.zip", System.IO.SearchOption.TopDirectoryOnly);
            if (arrResetZips.Length > 0)
            {
                // Appends the reset archives after the normal ones; since only a strictly greater
                // stamp replaces a stored one, a Sicherung archive wins a tie against a
                // BackupReset archive.
                System.Array.Resize<string>(ref arrZips, arrZips.Length + arrResetZips.Length);
                System.Array.Copy(arrResetZips, 0, arrZips, arrZips.Length - arrResetZips.Length, arrResetZips.Length);
            }
            foreach (string strSicherungKasseZip in arrZips)
            {
                string strDateinamenOhneExtension = System.IO.Path.GetFileNameWithoutExtension(strSicherungKasseZip);
                string strZeitStempel;
                int iZipKasseIndex;
                int iZipDatumIndex;
                int iZipZeitIndex;
                // The indices match the prefix lengths: "BackupReset_Kasse" has 17 characters and
                // "Sicherung_Kasse" 15, so the three-character till number starts right after the
                // prefix, followed by one more character before the time stamp begins.
                if (strDateinamenOhneExtension.StartsWith("BackupReset_Kasse"))
				{
                    iZipKasseIndex = 17;
                    iZipDatumIndex = 20;
                    iZipZeitIndex = 21;
                }
				else
				{
                    iZipKasseIndex = 15;
                    iZipDatumIndex = 18;
                    iZipZeitIndex = 19;
				}
                // Names shorter than the date index are skipped; since the date index equals the
                // till index plus 3, this check also keeps Substring(iZipKasseIndex, 3) in range.
                if (strDateinamenOhneExtension.Length >= iZipDatumIndex)
                {
                    string strZipKasse = strDateinamenOhneExtension.Substring(iZipKasseIndex, 3);
                    if (listKassen.Contains(strZipKasse))
                    {
                        // Only a name of exactly iZipDatumIndex + 16 characters carries a stamp,
                        // taken as the 15 characters from iZipZeitIndex to the end; any other
                        // length gives "", which compares lower than any stamp and so loses to a
                        // dated archive of the same till.
                        if (strDateinamenOhneExtension.Length == iZipDatumIndex + 2 * 8)
                        {
                            strZeitStempel = strDateinamenOhneExtension.Substring(iZipZeitIndex);
                        }
                        else
                        {
                            strZeitStempel = "";
                        }

                        // The first archive of a till is stored as is; later ones replace it only
                        // when their stamp is greater in string order.
                        if (!listKasseZip.ContainsKey(strZipKasse))
                        {
                            listKasseZip.Add(strZipKasse, strZeitStempel);
                            listKasseZEntpackt.Add(strZipKasse, strSicherungKasseZip);
                        }
                        else if (string.Compare(strZeitStempel, listKasseZip[strZipKasse]) > 0)
                        {
                            listKasseZip[strZipKasse] = strZeitStempel;
                            listKasseZEntpackt[strZipKasse] = strSicherungKasseZip;
                        }
                    }
                }
            }

            // oPB_Gesamt stays null here and is handed by reference to the MiroRo.Kasse.Misc
            // helpers.
            AI_WaitForm oWaitForm = null;
            System.Windows.Forms.ProgressBar oPB_Gesamt = null;
            try
            {
                oWaitForm = new AI_WaitForm();
                oWaitForm.NoEscape = true;
                oWaitForm.Text = "ELSTER-Daten aus SicherungKasse-ZIPs";
                // The upper bound is listKassen.Count + 1, while stepIt below runs once for each
                // till that has a selected archive.
                oWaitForm.setRange(1, listKassen.Count + 1, 1);
                oWaitForm.Show();
                oWaitForm.BringToFront();

                string strKasse;
                // Runs in till-number order because SortedList keeps its keys sorted.
                foreach (KeyValuePair<string, string> item in listKasseZEntpackt)
                {
                    strKasse = item.Key;
                    string strSicherungKasseZip = item.Value;

                    AI_GlobaleFunktionenCS.schreibeProtokollDatei("Verarbeite Datei " + strSicherungKasseZip + " fuer Kasse " + strKasse, strProtokollDatei);
                    oWaitForm.MeldText = "Kasse: " + strKasse;
                    oWaitForm.InfoText = "";
                    oWaitForm.stepIt();

                    // The file can disappear between the scan and this point; such archives are
                    // logged and skipped.
                    if (!System.IO.File.Exists(strSicherungKasseZip))
                    {
                        AI_GlobaleFunktionenCS.schreibeProtokollDatei("Datei ist nicht vorhanden! Datei wird uebersprungen.", strProtokollDatei);
                        continue;
                    }

                    AI_Kasse oKasse = null;
                    string strPfadEntpackt = "";
                    try
                    {
                        // A continue inside this try still runs the finally, so the till object is
                        // disposed in every case.
                        oKasse = AI_Kasse.getObject(strKasse, true);
                        if (!oKasse.istGueltig())
                        {
                            AI_GlobaleFunktionenCS.schreibeProtokollDatei("Kasse ist ungueltig! Datei wird uebersprungen.", strProtokollDatei);
                            continue;
                        }
                        // Each till gets its own extraction folder named after its number under
                        // XChange\Zip\entpackt.
                        strPfadEntpackt = System.IO.Path.Combine(DBCode.GetDBF(), "XChange", "Zip", "entpackt", strKasse);

                        oWaitForm.InfoText = "Schritt 1/2: Entpacke Sicherung";
                        oWaitForm.Refresh();

                        // Leftovers from an earlier run are removed first, so the helpers below
                        // see only files from this archive.
                        if (System.IO.Directory.Exists(strPfadEntpackt))
                        {
                            System.IO.Directory.Delete(strPfadEntpackt, true);
                        }
                        if (!System.IO.Directory.Exists(strPfadEntpackt))
                        {
                            System.IO.Directory.CreateDirectory(strPfadEntpackt);
                        }

                        AI_GlobaleFunktionenCS.schreibeProtokollDatei("Datei wird entpackt", strProtokollDatei);
                        // Only a successful extraction leads to the three import steps; a failed
                        // one is logged and the folder is still removed in finally.
                        if (MidaVik.MidaVik.extractZip(strSicherungKasseZip, strPfadEntpackt))
                        {
                            // Each of the three helpers gets the extraction folder and the till
                            // object by reference; an exception in any of them is caught below,
                            // logged with its full text and ends the work for this till only.
                            AI_GlobaleFunktionenCS.schreibeProtokollDatei("Daten werden gespeichert", strProtokollDatei);
                            oWaitForm.InfoText = "Schritt 2/2: speichere Daten";
                            oWaitForm.Refresh();

                            // ELSTER-Daten aus TSE-Belegen ermitteln
                            MiroRo.Kasse.Misc.speichereTSEBelege(strProtokollDatei, strPfadEntpackt, ref oKasse, ref oPB_Gesamt);

                            // ELSTER-Daten aus Stammdaten-Historie ermitteln
                            MiroRo.Kasse.Misc.speichereDSFinVKStammdatenHistorie(strProtokollDatei, strPfadEntpackt, ref oKasse, ref oPB_Gesamt);

                            // ELSTER-Daten aus INI-Dateien ermitteln
                            MiroRo.Kasse.Misc.getDatenAusINIs(strProtokollDatei, strPfadEntpackt, ref oKasse, false);

                            System.Threading.Thread.Sleep(500);
                        }
                        else
                        {
                            AI_GlobaleFunktionenCS.schreibeProtokollDatei("FEHLER: Datei konnte nicht entpackt werden! Datei wird uebersprungen.", strProtokollDatei);
                        }
                    }
                    catch (Exception e)
                    {
                        // Errors of one till are logged, and the loop goes on with the next till.
                        AI_GlobaleFunktionenCS.schreibeProtokollDatei("FEHLER:\n" + e.ToString(), strProtokollDatei);
                    }
                    finally
                    {
                        if (oKasse != null)
                        {
                            oKasse.Dispose();
                        }

                        // Pfad wieder loeschen
                        if (strPfadEntpackt != string.Empty && System.IO.Directory.Exists(strPfadEntpackt))
                        {
                            // Removes the extracted files in every outcome; strPfadEntpackt is
                            // still "" when the till was invalid, so nothing is deleted then.
                            System.IO.Directory.Delete(strPfadEntpackt, true);
                        }
                    }
                }
            }
            catch
            { }
            finally
            {
                if (oWaitForm != null)
                {
                    // Errors outside the per-till handling are swallowed by the empty catch above;
                    // the wait form is still closed and disposed.
                    oWaitForm.Close();
                    oWaitForm.Dispose();
                }
            }
        }
        #endregion //SICHERUNGLEGACY

        #region INBETRIEBNAHMELEGACY
        // Inbetriebnahmedatum und ggf. Anschaffungsdatum (eine Woche vorher) aus historischen ABSCHLUS.DBF-Daten
        public static void ermittleInbetriebnahmeAS(string strProtokollDatei, List<string> listKasseNr, bool bVorhandendesDatumErsetzen, bool bMitAnschaffungsdatum)
        {
            // ABSCHLUS is opened once for all tills and switched to the index "ABSCHNR", on which
            // the seek by till number and the loop below run; if opening or selecting fails, a
            // message box is shown, the log is written and no till is changed.
            DBDatei oDBDateiAbschlus = null;
            try
            {
                oDBDateiAbschlus = new DBDatei("ABSCHLUS");
                if (!oDBDateiAbschlus.isValid() || oDBDateiAbschlus.select("ABSCHNR") != DBCode.__r4success)
                {
                    AI_GlobaleFunktionenCS.schreibeProtokollDateiMitMessageBox("Datei ABSCHLUS.DBF konnte nicht geoeffnet werden! Funktion wird abgebrochen.", strProtokollDatei, "FEHLER", System.Windows.Forms.MessageBoxIcon.Error);
                    return;
                }

                foreach (string strKasseNr in listKasseNr)
                {
                    AI_GlobaleFunktionenCS.schreibeProtokollDatei("Pruefe Abschluss-Daten fuer Kasse " + strKasseNr, strProtokollDatei);

                    // Each till object is disposed in the finally below, which also runs for every
                    // continue.
                    AI_Kasse oKasse = AI_Kasse.getObject(strKasseNr, true);
                    try
                    {
                        if (!oKasse.istGueltig())
                        {
                            AI_GlobaleFunktionenCS.schreibeProtokollDatei("Kasse ist ungueltig! Kasse wird uebersprungen.", strProtokollDatei);
                            continue;
                        }
                        // An existing commissioning date is kept unless bVorhandendesDatumErsetzen
                        // is true.
                        if (oKasse.getInbetriebnahmeDatumISO().Trim() != string.Empty && !bVorhandendesDatumErsetzen)
                        {
                            AI_GlobaleFunktionenCS.schreibeProtokollDatei("Das bereits vorhandene Inbetriebnahmedatum soll nicht ueberschrieben werden! Kasse wird uebersprungen.", strProtokollDatei);
                            continue;
                        }

                        string strKasse = oKasse.getNummer();
                        string strFiliale = oKasse.getFiliale();
                        string strDatumInbetriebnahmeVorgefunden = "";
                        string strDatumInbetriebnahmeAusAndererFilialeVorgefunden = "";
                        // Positions on the first record of this till; the loop reads on while
                        // KASSE still matches, so it relies on the index keeping one till's
                        // records together.
                        oDBDateiAbschlus.HISSeek(strKasse);
                        while (!oDBDateiAbschlus.eof() && oDBDateiAbschlus.GetTrim("KASSE") == strKasse)
                        {
                            if (oDBDateiAbschlus.GetTrim("FILIALE") == strFiliale)
                            {
                                // Wir suchen nach einem Datum in der gleichen Filiale!
                                if (strDatumInbetriebnahmeVorgefunden == string.Empty && oDBDateiAbschlus.GetTrim("DATUM").Length == 8)
                                {
                                    // Only 8-character DATUM values from the till's current branch
                                    // count, and within an unbroken run of such records the first
                                    // one is kept.
                                    strDatumInbetriebnahmeVorgefunden = oDBDateiAbschlus.GetTrim("DATUM");
                                }
                            }
                            else if (strDatumInbetriebnahmeVorgefunden != string.Empty)
                            {
                                // Falls es in der gleichen Filiale kein Datum gibt, suchen wir nach spätestem Datum.
                                strDatumInbetriebnahmeAusAndererFilialeVorgefunden = strDatumInbetriebnahmeVorgefunden;
                                // A record from another branch after a found date moves that date
                                // into the fallback and clears the current one, so a later record
                                // of the current branch can set a new date. Example: branch A with
                                // d1, then branch B, then branch A with d3 gives d3; A with d1
                                // followed only by B gives d1 through the fallback; records only
                                // from other branches give no date.
                                strDatumInbetriebnahmeVorgefunden = "";
                            }
                            oDBDateiAbschlus.HISSkip();
                        }

                        if (strDatumInbetriebnahmeVorgefunden == string.Empty && strDatumInbetriebnahmeAusAndererFilialeVorgefunden != string.Empty)
                        {
                            // The fallback is used only when no date remains after the last branch
                            // switch.
                            strDatumInbetriebnahmeVorgefunden = strDatumInbetriebnahmeAusAndererFilialeVorgefunden;
                        }

                        if (strDatumInbetriebnahmeVorgefunden != string.Empty)
                        {
                            AI_GlobaleFunktionenCS.schreibeProtokollDatei("Inbetriebnahmedatum wird gesetzt auf: " + AI_GlobaleFunktionenCS.DatumISO2DE(strDatumInbetriebnahmeVorgefunden), strProtokollDatei);
                            // The commissioning date is stored before the purchase-date checks, so
                            // it stays set even when those checks skip the rest.
                            oKasse.setInbetriebnahmeDatumISO(strDatumInbetriebnahmeVorgefunden);

                            // continue here ends the work for this till after its commissioning
                            // date.
                            if (!bMitAnschaffungsdatum)
                            {
                                AI_GlobaleFunktionenCS.schreibeProtokollDatei("Anschaffungsdatum soll nicht gesetzt werden.", strProtokollDatei);
                                continue;
                            }

                            // An existing purchase date blocks only the purchase-date update; the
                            // commissioning date set above stays.
                            if (oKasse.getAnschaffungDatumISO().Trim() != string.Empty && !bVorhandendesDatumErsetzen)
                            {
                                AI_GlobaleFunktionenCS.schreibeProtokollDatei("Das bereits vorhandene Anschaffungsdatum soll nicht ueberschrieben werden! Kasse wird uebersprungen.", strProtokollDatei);
                                continue;
                            }

                            DateTime dtInbetriebnahmedatum = DateTime.MinValue;
                            // If the ISO string does not parse, no purchase date is written and
                            // nothing is logged.
                            if (AI_GlobaleFunktionenCS.DatumISO2DateTime(strDatumInbetriebnahmeVorgefunden, out dtInbetriebnahmedatum))
                            {
                                // Anschaffungsdatum eine Woche vor Inbetriebnahme
                                dtInbetriebnahmedatum = dtInbetriebnahmedatum.AddDays(-7);
                                // The parsed date is moved back seven days and written back as
                                // yyyyMMdd, so a commissioning date in the first week of a month
                                // gives a purchase date in the month before.
                                AI_GlobaleFunktionenCS.schreibeProtokollDatei("Anschaffungsdatum wird gesetzt auf: " + dtInbetriebnahmedatum.ToString("dd.MM.yyyy"), strProtokollDatei);
                                oKasse.setAnschaffungDatumISO(dtInbetriebnahmedatum.ToString("yyyyMMdd"));
                            }
                        }
                    }
                    finally
                    {
                        if (oKasse != null)
                        {
                            oKasse.Dispose();
                        }
                    }
                }
            }
            catch
            { }
            finally
            {
                // Errors anywhere in the method are swallowed; the table is closed only while
                // still valid and then always disposed.
                if (oDBDateiAbschlus != null)
                {
                    if (oDBDateiAbschlus.isValid())
                    {
                        oDBDateiAbschlus.close();
                    }
                    oDBDateiAbschlus.Dispose();
                }
            }

        }
        #endregion //INBETRIEBNAHMELEGACY

        public static bool ELSTERSonderfunktionenOK()
        {
            // True only when both keys in section "Sonderfunktionen" of getIniDatei() hold a
            // non-empty value; any content counts.
            return MiroRoNET.GetIni("Sonderfunktionen", "ELSTERDatenAusKassensicherungen_DatumZeit", "", getIniDatei()) != string.Empty
                && MiroRoNET.GetIni("Sonderfunktionen", "InbetriebnahmedatumAusAbschlussdaten_DatumZeit", "", getIniDatei()) != string.Empty;
        }

		public static bool checkELSTERMeldungJN()
		{
            bool bELSTERMeldungJN = false;
            // The loop stops at the first till that is active, has UebertragungsArt "I" or "N",
            // has a branch and whose branch resolves to "DE"; with no such till, or no tills at
            // all, the result is false.
            AI_Kasse[] listKasse = AI_Kasse.getObjList(true);
            foreach (AI_Kasse oKasse in listKasse)
            {
                // && stops at the first false part, so getFilialNrLandISO runs only for active
                // tills with a matching type and a branch.
                bELSTERMeldungJN = !oKasse.getInaktiv()
                    && (oKasse.getUebertragungsArt() == "I" || oKasse.getUebertragungsArt() == "N")
                    && oKasse.getFiliale().Trim() != string.Empty
                    && getFilialNrLandISO(oKasse.getFiliale()) == "DE"
                    ;
                if (bELSTERMeldungJN)
                {
                    break;
                }
            }

            return bELSTERMeldungJN;
        }

        public static bool checkELSTERStartCenterHinweisJN(int iUserID, bool bSperreFibu, out bool bFallbackHinweis)
        {
            // Loads the settings from getIniDatei() on each call and passes the user ID and Fibu
            // lock through; the fallback flag is set by AI_ELSTER_Settings.
            AI_ELSTER_Settings oELSTERSettings = new AI_ELSTER_Settings(getIniDatei());

            return oELSTERSettings.checkStartCenterHinweisJN(iUserID, bSperreFibu, out bFallbackHinweis);
        }

        public static bool checkELSTERMeldungOffen()
        {
            // A missing last export (null) counts as open, as does a non-empty delta-open time
            // stamp in AI_ELSTER_Settings.
            return AI_ELSTER_ExportXMLInfo.getLastExportXMLInfo(true) == null
                || AI_ELSTER_Settings.getDeltaExportCheck_DeltaExportOffen_Timestamp() != string.Empty;
        }

        public static bool checkELSTERListeAktuellFehler()
        {
            // A non-empty time stamp means this error state is stored; the next method follows the
            // same pattern for the export list.
            return AI_ELSTER_Settings.getDeltaExportCheck_ListeAktuellFehler_Timestamp() != string.Empty;
        }

        public static bool checkELSTERListeExportFehler()
        {
            return AI_ELSTER_Settings.getDeltaExportCheck_ListeExportFehler_Timestamp() != string.Empty;
        }

        #region Pruefungen
        public static string getFilialNrLandISO(string strFilialNr, bool bFallbackFirma = true)
        {
            string strLandISO = "";
            // An invalid branch gives ""; using disposes the branch object in every case.
            using (AI_Filiale oFiliale = AI_Filiale.getObject(strFilialNr, true))
            {
                if (oFiliale.istGueltig())
                {
                    strLandISO = getFilialeLandISO(oFiliale, bFallbackFirma);
                }
            }
            return strLandISO;
        }

        public static string getFilialeLandISO(AI_Filiale oFiliale, bool bFallbackFirma = true)
        {
            // The branch's land comes first; only when it is empty and bFallbackFirma is true does
            // the firm's land take its place.
            string strLandISO = oFiliale.getLand().Trim();
            if (strLandISO == string.Empty & bFallbackFirma)
            {
                using (AI_Firma oFirma = AI_Firma.getObject(oFiliale.getFirma(), true))
                {
                    if (oFirma.istGueltig())
                    {
                        strLandISO = oFirma.getLand().Trim();
                    }
                }
            }

            // After trimming, a legacy "D" becomes "DE"; other non-empty codes are looked up by
            // AI_Einstellungen.ErmittleLandISO_Alpha2 and replaced by the alpha-2 code, and if the
            // lookup fails the value is kept as is, so a later comparison with "DE" treats it as
            // foreign.
            strLandISO = DBCode.fabtrim(strLandISO);

            // 'D' gibt es in Altdatenbanken
            // nach Landcodes ISO3166 suchen
            if (strLandISO == "D")
            {
                strLandISO = "DE";
            }
            else if (strLandISO != string.Empty && strLandISO != "DE")
            {
                string strAlpha2;
                string strAlpha3;
                if (AI_Einstellungen.ErmittleLandISO_Alpha2(strLandISO, out strAlpha2, out strAlpha3))
                {
                    strLandISO = strAlpha2;
                }
            }
            return strLandISO;
        }

        public static bool checkKasseMeldungJN(AI_Kasse oKasse, out SortedList<ELSTER_MeldungN_Grund, string> slistMeldungN_Gruende, bool bEinlagerungFiliale = true)
        {
            // Always starts a fresh list; the till must be reported exactly when no reason is
            // added, so the return value is whether the list is empty.
            slistMeldungN_Gruende = new SortedList<ELSTER_MeldungN_Grund, string>();
            ELSTER_MeldungN_Grund iMeldungN_Grund;
            try
            {
                string strFilialNr = oKasse.getFiliale().Trim();
                string strEinlagerungFilialNr = oKasse.getEinlagerungFiliale().Trim();

                // Pruefen, Kasse ist Abfragestation (Kasse oder FOOT FIT)
                if (oKasse.getAbfragestation() || oKasse.getAbfragestationFootFit().Trim() == "1")
                {
                    // Either flag marks a query station; the FOOT FIT flag is stored as the string
                    // "1".
                    iMeldungN_Grund = ELSTER_MeldungN_Grund.KasseIstAbfragestation;
                    slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund));
                }

                // Pruefen, Kasse ist Sonst. Kasse
                if (oKasse.getUebertragungsArt().Trim() == "E" || oKasse.getUebertragungsArt().Trim() == "S")
                {
                    // UebertragungsArt "E" or "S" marks the other-till type.
                    iMeldungN_Grund = ELSTER_MeldungN_Grund.KasseIstSonstKasse;
                    slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund));
                }

                // Pruefen, Datum Ausserbetriebnahme vor ELSTER-Anlaufdatum
                if (s_strMeldungN_AusserbetriebnahmeBisDatumISO == null)
                {
                    // Read once per process; the INI default applies when the key is missing.
                    s_strMeldungN_AusserbetriebnahmeBisDatumISO = MiroRoNET.GetIni("Allgemein", "MeldungN_AusserbetriebnahmeBisDatumISO", "20250630", getIniDatei());
                }
                if (oKasse.getAusserbetriebnahmeDatumISO().Trim() != string.Empty)
                {
                    // Dates are yyyyMMdd strings, so string comparison follows date order; a
                    // decommissioning date on or before the cut-off day adds the reason.
                    if (string.Compare(oKasse.getAusserbetriebnahmeDatumISO(), s_strMeldungN_AusserbetriebnahmeBisDatumISO) <= 0)
                    {
                        iMeldungN_Grund = ELSTER_MeldungN_Grund.AusserbetriebnahmeVorMeldefrist;
                        slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getAusserbetriebnahmeDatumISO().Trim())));
                    }
                }
                // Bei Einlagerung Filiale ist das Datum VON in der Kasse eingestellt und kann auch Zukunftsdatum sein
                else if (!bEinlagerungFiliale && strEinlagerungFilialNr != string.Empty)
                {
                    // Without a decommissioning date and with bEinlagerungFiliale false, a storage
                    // start date on or before the cut-off day counts the same way; with
                    // bEinlagerungFiliale true the storage branch is checked below instead.
                    if (oKasse.getEinlagerungDatumVonISO().Trim() != string.Empty && string.Compare(oKasse.getEinlagerungDatumVonISO(), s_strMeldungN_AusserbetriebnahmeBisDatumISO) <= 0)
                    {
                        iMeldungN_Grund = ELSTER_MeldungN_Grund.AusserbetriebnahmeVorMeldefrist;
                        slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getEinlagerungDatumVonISO().Trim())));
                    }
                }

                // Uns stehen nur ISO-Länderdaten aus den Filialen und Firmendaten zur Verfügung!
                if (!bEinlagerungFiliale || strEinlagerungFilialNr == string.Empty)
                {
                    // The home branch is checked unless bEinlagerungFiliale is true and a storage
                    // branch is set; the two conditions are complements, so exactly one of this
                    // block and the next runs.
                    using (AI_Filiale oFiliale = AI_Filiale.getObject(strFilialNr, true))
                    {
                        if (oFiliale.istGueltig())
                        {
                            string strLandISO = getFilialeLandISO(oFiliale);
                            // An invalid branch, an empty land and a foreign land give three
                            // different reasons, each with the branch number in its text.
                            if (strLandISO == string.Empty)
                            {
                                iMeldungN_Grund = ELSTER_MeldungN_Grund.FilialeLandUnbekannt;
                                slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, strFilialNr));
                            }
                            else if (strLandISO != "DE")
                            {
                                iMeldungN_Grund = ELSTER_MeldungN_Grund.FilialeLandNichtDE;
                                slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, strFilialNr, strLandISO));
                            }
                        }
                        else
                        {
                            iMeldungN_Grund = ELSTER_MeldungN_Grund.FilialeUngueltig;
                            slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, strFilialNr));
                        }
                    }
                }

                // Pruefen, Einlagerungsfiliale unbekannt oder im Ausland
                if (bEinlagerungFiliale && strEinlagerungFilialNr != string.Empty)
                {
                    // Same three outcomes for the storage branch, with its own reason codes.
                    using (AI_Filiale oFilialeEinlagerung = AI_Filiale.getObject(strEinlagerungFilialNr, true))
                    {
                        if (oFilialeEinlagerung.istGueltig())
                        {
                            string strLandISO = getFilialeLandISO(oFilialeEinlagerung);
                            if (strLandISO == string.Empty)
                            {
                                iMeldungN_Grund = ELSTER_MeldungN_Grund.EinlagerungFilialeLandUnbekannt;
                                slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, strEinlagerungFilialNr));
                            }
                            else if (strLandISO != "DE")
                            {
                                iMeldungN_Grund = ELSTER_MeldungN_Grund.EinlagerungFilialeLandNichtDE;
                                slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, strEinlagerungFilialNr, strLandISO));
                            }
                        }
                        else
                        {
                            iMeldungN_Grund = ELSTER_MeldungN_Grund.EinlagerungFilialeUngueltig;
                            slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund, strEinlagerungFilialNr));
                        }
                    }
                }
            }
            catch
            {
                // Any exception adds PruefungNichtErfolgreich to the reasons collected so far, so
                // a failed check always returns false.
                iMeldungN_Grund = ELSTER_MeldungN_Grund.PruefungNichtErfolgreich;
                slistMeldungN_Gruende.Add(iMeldungN_Grund, getMeldungN_GrundText(iMeldungN_Grund));
            }
            return slistMeldungN_Gruende.Count == 0;
        }

        public static string getInfoTextELSTERDatenAS(AI_Kasse oKasse, out Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAufzeichnungssystem, out Aufzeichnung146aAufzeichnung146aAngabenAufzeichnungssystem oAufzeichnungssystem4TSEInfo, out bool bELSTERMeldungJN, out string strMeldungN_GruendeText_MeldungJ_FehlerText)
        {
            string strELSTERInfoTextKasse = "";
            oAufzeichnungssystem = null;
            oAufzeichnungssystem4TSEInfo = null;
            bELSTERMeldungJN = false;
            strMeldungN_GruendeText_MeldungJ_FehlerText = "";

            // The first object always comes from getAufzeichnungssystem(oKasse, true); a second
            // one with false is built only for a till with a storage branch, otherwise both out
            // parameters refer to the same object.
            oAufzeichnungssystem = AI_ELSTER_ExportXML.getAufzeichnungssystem(oKasse, true);
            if (oKasse.getEinlagerungFiliale().Trim() != string.Empty)
            {
                oAufzeichnungssystem4TSEInfo = AI_ELSTER_ExportXML.getAufzeichnungssystem(oKasse, false);
            }
            else
            {
                oAufzeichnungssystem4TSEInfo = oAufzeichnungssystem;
            }

            SortedList<Misc.ELSTER_MeldungN_Grund, string> slistMeldungN_Gruende;
            // Uses the default bEinlagerungFiliale = true, so a stored till is judged by its
            // storage branch.
            bELSTERMeldungJN = Misc.checkKasseMeldungJN(oKasse, out slistMeldungN_Gruende);
            if (!bELSTERMeldungJN)
            {
                // Example: one reason gives "KEINE Meldung an ELSTER! Grund:\r\n- Kasse ist
                // Abfragestation."; two or more use "Gründe:" with one "- " line each. Field
                // errors from check() are reported only for a till that must be reported.
                strMeldungN_GruendeText_MeldungJ_FehlerText = "KEINE Meldung an ELSTER! " + (slistMeldungN_Gruende.Count > 1 ? "Gründe:" : "Grund:") + "\r\n- " + string.Join("\r\n- ", slistMeldungN_Gruende.Values);
            }
            else if (oAufzeichnungssystem != null && !oAufzeichnungssystem.check())
            {
                strMeldungN_GruendeText_MeldungJ_FehlerText = "Es gibt FEHLER in den Angaben:\r\n" + oAufzeichnungssystem.getHIS_ListeFehlerText();
            }

            if (oAufzeichnungssystem != null)
            {
                strELSTERInfoTextKasse += "Art des eAs: " + oAufzeichnungssystem.getArtASText() + "\r\n";
                strELSTERInfoTextKasse += "Software des eAs: " + oAufzeichnungssystem.Software + "\r\n";
                strELSTERInfoTextKasse += "SerienNr des eAs: " + oAufzeichnungssystem.SeriennummerAS + "\r\n";
                strELSTERInfoTextKasse += "Hersteller des eAs: " + oAufzeichnungssystem.Hersteller + "\r\n";
                strELSTERInfoTextKasse += "Modell des eAs: " + oAufzeichnungssystem.Modell + "\r\n";
                strELSTERInfoTextKasse += "\r\n";
                // With a storage branch the text has two sections: the home branch with dates from
                // the till record, using the storage start date as decommissioning date, and then
                // the storage branch with the dates of the system object.
                if (oAufzeichnungssystem.HIS_EinlagerungFilialNr != string.Empty)
                {
                    strELSTERInfoTextKasse += "Einlagerung in Filiale " + oKasse.getEinlagerungFiliale().Trim() + " ab Datum: " + AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getEinlagerungDatumVonISO().Trim()) + "\r\n";
                    strELSTERInfoTextKasse += "\r\n";
                }

                if (oAufzeichnungssystem.HIS_EinlagerungFilialNr != string.Empty)
                {
                    strELSTERInfoTextKasse += "Daten für Filiale " + oAufzeichnungssystem.HIS_FilialNr + "\r\n";
                    strELSTERInfoTextKasse += "Anschaffung des eAs: " + AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getAnschaffungDatumISO().Trim()) + "\r\n";
                    if (oKasse.getInbetriebnahmeDatumISO().Trim() != string.Empty)
                    {
                        strELSTERInfoTextKasse += "Inbetriebnahme des eAs: " + AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getInbetriebnahmeDatumISO().Trim()) + "\r\n";
                    }
                    strELSTERInfoTextKasse += "Außerbetriebnahme des eAs: " + AI_GlobaleFunktionenCS.DatumISO2DE(oKasse.getEinlagerungDatumVonISO().Trim()) + "\r\n";
                    strELSTERInfoTextKasse += "Grund der Außerbetriebnahme des eAs: Einlagerung in Fil " + oKasse.getEinlagerungFiliale() + "\r\n";
                    if (oAufzeichnungssystem.Bemerkungen != string.Empty)
                    {
                        strELSTERInfoTextKasse += "Bemerkungen zum eAs: " + oKasse.getELSTER_Bemerkungen().Trim() + "\r\n";
                    }
                    strELSTERInfoTextKasse += "\r\n";
                    strELSTERInfoTextKasse += "Daten für Einlagerung-Filiale " + oAufzeichnungssystem.HIS_EinlagerungFilialNr + "\r\n";
                    strELSTERInfoTextKasse += "Anschaffung des eAs: " + oAufzeichnungssystem.AnschaffungAS + "\r\n";
                    if (oAufzeichnungssystem.InbetriebnahmeAS != string.Empty)
                    {
                        strELSTERInfoTextKasse += "Inbetriebnahme des eAs: " + oAufzeichnungssystem.InbetriebnahmeAS + "\r\n";
                    }
                    if (oAufzeichnungssystem.Bemerkungen != string.Empty)
                    {
                        strELSTERInfoTextKasse += "Bemerkungen zum eAs: " + oAufzeichnungssystem.Bemerkungen + "\r\n";
                    }
                }
                else
                {
                    // Without storage, all dates come from the system object; the commissioning
                    // line appears only when its trimmed value is non-empty.
                    strELSTERInfoTextKasse += "Daten für Filiale " + oAufzeichnungssystem.HIS_FilialNr + "\r\n";
                    strELSTERInfoTextKasse += "Anschaffung des eAs: " + oAufzeichnungssystem.AnschaffungAS + "\r\n";
                    if (oAufzeichnungssystem.InbetriebnahmeAS.Trim() != string.Empty)
                    {
                        strELSTERInfoTextKasse += "Inbetriebnahme des eAs: " + oAufzeichnungssystem.InbetriebnahmeAS + "\r\n";
                    }
                    if (oAufzeichnungssystem.AusserbetriebnahmeAS != string.Empty)
                    {
                        strELSTERInfoTextKasse += "Außerbetriebnahme des eAs: " + oAufzeichnungssystem.AusserbetriebnahmeAS + "\r\n";
                        strELSTERInfoTextKasse += "Grund der Außerbetriebnahme des eAs: " + oAufzeichnungssystem.AusserbetriebnahmeAS + "\r\n";
                    }
                    if (oAufzeichnungssystem.Bemerkungen != string.Empty)
                    {
                        strELSTERInfoTextKasse += "Bemerkungen zum eAs: " + oAufzeichnungssystem.Bemerkungen + "\r\n";
                    }
                }
                strELSTERInfoTextKasse += "\r\n";
            }

            // Meldung auf abweichender Firma überschreibt Firmendaten in der Filiale
            if (bELSTERMeldungJN && oAufzeichnungssystem != null && oAufzeichnungssystem.HIS_ExportFirmaNr != string.Empty)
            {
                // Added only for a reportable till whose system object names an export firm;
                // "ABWEICHEND von Filialstamm" appears when HIS_AbwFirmaNr is set, and the firm's
                // name and tax number only when the firm record is valid.
                strELSTERInfoTextKasse += "Meldung " + (oAufzeichnungssystem.HIS_AbwFirmaNr != string.Empty ? "ABWEICHEND von Filialstamm " : "") + "auf Firma " + oAufzeichnungssystem.HIS_ExportFirmaNr;
                using (AI_Firma oFirma = AI_Firma.getObject(oAufzeichnungssystem.HIS_ExportFirmaNr, true))
                {
                    if (oFirma.istGueltig())
                    {
                        strELSTERInfoTextKasse += ": " + oFirma.getName1().Trim() + " / ELSTER-Steuernummer " + oFirma.getElsterSteuerNr().Trim();
                    }
                    strELSTERInfoTextKasse += "\r\n";
                }
                strELSTERInfoTextKasse += "\r\n";
            }

            if (oAufzeichnungssystem4TSEInfo != null)
            {
                // TSE details come from the second object, which for a stored till is built with
                // false instead of true.
                strELSTERInfoTextKasse += oAufzeichnungssystem4TSEInfo.getInfoTextTSE();
                strELSTERInfoTextKasse += "\r\n";
            }

            // The text is empty when both system objects are null, since the firm block also needs
            // the first one.
            return strELSTERInfoTextKasse;
        }

        public static string getTextStringList(List<string> listString, string strPrefix, string strPostfix)
        {
            if (listString.Count > 0)
            {
                // Example: ["a", "b"] with prefix "- " and postfix "\r\n" gives "- a\r\n- b"; the
                // postfix goes only between items, and an empty list gives "".
                return strPrefix + string.Join(strPostfix + strPrefix, listString);
            }
            else
            {
                return "";
            }
        }
        #endregion

        //
        // Laufwerke
        //
        public static string getClientPfadLokal(string strPfad)
        {
            // Maps a redirected Remote Desktop drive to a local drive letter: "\\tsclient\C\Daten"
            // becomes "C:\Daten". The path needs at least 13 characters, the exact prefix and a
            // backslash right after the one-letter drive name; any other path is returned
            // unchanged.
            string strPfadLokal = strPfad;
            // sehr grobe Pruefung auf Netzwerk-Laufwerk fuer strPfad!
            if (strPfadLokal.Length >= 13 && strPfadLokal.Substring(0, 11) == "\\\\tsclient\\" && strPfadLokal.Substring(12, 1) == "\\")
            {
                strPfadLokal = strPfadLokal.Substring(11);
                strPfadLokal = strPfadLokal.Substring(0, 1) + ":" + strPfadLokal.Substring(1);
            }
            return strPfadLokal;
        }

        public static bool checkELSTERDeltaExport(bool bAutoModus)
        {
            // AI_ELSTER_ExportXMLInfo zum letzten Export bestimmen - null bei Problem
            AI_ELSTER_ExportXMLInfo oELSTER_ExportXMLInfoBasis = AI_ELSTER_ExportXMLInfo.getLastExportXMLInfo(true);
            // No prior export or an empty ID ends the check with false and stores nothing.
            if (oELSTER_ExportXMLInfoBasis == null || oELSTER_ExportXMLInfoBasis.ID.Trim() == string.Empty)
            {
                return false;
            }

            AI_ELSTER_ExportXML.ExportSettings oExportSettings = new AI_ELSTER_ExportXML.ExportSettings();
            // The last export's ID becomes the comparison base for the new export object.
            oExportSettings.ID_Basis = oELSTER_ExportXMLInfoBasis.ID.Trim();

            AI_ELSTER_ExportXML oELSTERExportXML = new AI_ELSTER_ExportXML(ref oExportSettings);

            // Listen im ExportXML erstellen - bei Fehler return false; ohne Anzeige
            int iCountDeltaExport = oELSTERExportXML.erzeugeListenFirma_Filiale_Aufzeichnung146a(true);
            // A negative count or any of the three lists missing means the comparison failed; the
            // error is stored in the settings before returning false.
            if (iCountDeltaExport < 0 || oELSTERExportXML.ListeFirma_Filiale_Aufzeichnung146a_Aktuell == null || oELSTERExportXML.ListeFirma_Filiale_Aufzeichnung146a_Basis == null || oELSTERExportXML.ListeFirma_Filiale_Aufzeichnung146a_Export == null)
            {
                AI_ELSTER_Settings.setDeltaExportCheck_Fehler(null, "");
                return false;
            }

            // One OK time stamp is created first and reused when the three flags are stored, so
            // they share the same time; the same three flags then go to the reset call.
            string strTS_OK = AI_ELSTER_Settings.setDeltaExportCheck_OK_Timestamp(null);
            bool bDeltaExportOffen_JN = iCountDeltaExport > 0;
            bool bListeAktuellFehler_JN = oELSTERExportXML.ListeFirma_Filiale_Aufzeichnung146a_Aktuell_MeldungJ_FehlerJN;
            bool bListeExportFehler_JN = oELSTERExportXML.ListeFirma_Filiale_Aufzeichnung146a_Export_MeldungJ_FehlerJN;
            // The mail-OK states are read before the calls below store the new flags.
            bool bEMailOK_DeltaExportOffen_JN = AI_ELSTER_Settings.getDeltaExportCheck_EMailOK_DeltaExportOffen_Timestamp() != string.Empty;
            bool bEMailOK_ListeAktuellFehler_JN = AI_ELSTER_Settings.getDeltaExportCheck_EMailOK_ListeAktuellFehler_Timestamp() != string.Empty;
            AI_ELSTER_Settings.setDeltaExportCheck_OK_Timestamps(bDeltaExportOffen_JN, bListeAktuellFehler_JN, bListeExportFehler_JN, strTS_OK, false);
            AI_ELSTER_Settings.resetDeltaExportCheck_OK_Timestamps(bDeltaExportOffen_JN, bListeAktuellFehler_JN, bListeExportFehler_JN);

            //
            // Zusaetzlich: E-Mail versenden, nur bei Auto-Modus
            //
            if (!bAutoModus)
            {
                // Manual runs stop here; only auto mode goes on to the mail.
                return true;
            }

            AI_ELSTER_Settings oELSTER_Settings = new AI_ELSTER_Settings(getIniDatei());
            if (!oELSTER_Settings.EMailHinweis_SendenJN)
            {
                return true;
            }

            //
            // Statusmeldung oder nur Hinweis
            //
            bool bStatusEMail = (bDeltaExportOffen_JN || bListeAktuellFehler_JN || bListeExportFehler_JN) && AI_ELSTER_Settings.getDeltaExportCheck_EMailHinweisOK_Timestamp() == string.Empty;
            // bStatusEMail is true when something is open or faulty and no hint-OK time stamp
            // exists; bForceStatusEMail is true when any current flag differs from the stored
            // mail-OK state it is compared with.
            bool bForceStatusEMail = (bDeltaExportOffen_JN != bEMailOK_DeltaExportOffen_JN) || (bListeAktuellFehler_JN != bEMailOK_ListeAktuellFehler_JN) || (bListeExportFehler_JN != bEMailOK_ListeAktuellFehler_JN);

            string strEMailSubject;
            string strEMailBody;
            // Both calls receive the negated flag, so sendeEMail's bStatusEMail parameter is true
            // exactly when bStatusEMail here is false.
            oELSTERExportXML.getEMailText(!bStatusEMail, out strEMailSubject, out strEMailBody, oELSTER_Settings.EMailHinweis_HTML);

            sendeEMail(oELSTER_Settings, !bStatusEMail, bForceStatusEMail, strEMailSubject, strEMailBody);

            return true;
        }

        private static void sendeEMail(AI_ELSTER_Settings oELSTER_Settings, bool bStatusEMail, bool bForceStatusEMail, string strEMailSubject, string strEMailBody)
        {
            // Status-E-Mails nur in den eingestellten Abstaenden versenden ODER wenn das erzwungen wird
            if (bStatusEMail && !bForceStatusEMail && !oELSTER_Settings.checkEMailHinweisStatusSenden())
            {
                // With the flag true and nothing forcing it, a mail goes out only when
                // checkEMailHinweisStatusSenden agrees; a false flag always goes on to sending.
                return;
            }

            try
            {
                // Recipient and copy lists are split on commas and empty parts dropped, but spaces
                // after a comma stay in the addresses because only the whole string is trimmed.
                List<string> listEmpfaenger = new List<string>(oELSTER_Settings.EMailHinweis_Empfaenger.Trim().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
                List<string> listKopie = new List<string>(oELSTER_Settings.EMailHinweis_Kopie.Trim().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
                if (HISMail.SendEmail(
                    listEmpfaenger,
                    oELSTER_Settings.EMailHinweis_Absender.Trim(),
                    strEMailSubject,
                    strEMailBody,
                    oELSTER_Settings.EMailHinweis_Anmeldename.Trim(),
                    oELSTER_Settings.EMailHinweis_Passwort.Trim(),
                    oELSTER_Settings.EMailHinweis_SMTPServer.Trim(),
                    oELSTER_Settings.EMailHinweis_SMTPPort,
                    null,
                    oELSTER_Settings.EMailHinweis_SMTPSSL,
                    listKopie,
                    null,
                    oELSTER_Settings.EMailHinweis_HTML))
                {
                    // Success stores a mail-OK time stamp for the flag's kind; a false result or
                    // any exception stores the error time stamp, so errors from sending do not
                    // reach checkELSTERDeltaExport.
                    AI_ELSTER_Settings.setDeltaExportCheck_EMailOK_Timestamp(bStatusEMail);
                }
                else
                {
                    AI_ELSTER_Settings.setDeltaExportCheck_EMailFehler_Timestamp();
                }
            }
            catch
            {
                AI_ELSTER_Settings.setDeltaExportCheck_EMailFehler_Timestamp();
            }
        }
    }
}
