/*
 * Holds the ELSTER export options and the stored status of the delta-export check, all kept in INI
 * files through MiroRoNET.GetIni and SetIni. An instance loads its options from the INI path given
 * to the constructor and writes them back with schreibeIni. The static members read and write
 * status keys in a path fixed when the type is initialized. Export and check code record when
 * anomalies were first seen, when e-mails were sent and when users acknowledged the start-center
 * hint. checkStartCenterHinweisJN and checkEMailHinweisStatusSenden compare these yyyyMMddHHmmss
 * timestamps against an effective current date, which an INI entry can override.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Newtonsoft.Json;
using MiroRo.Misc;

namespace MiroRo.ELSTER
{
    /// <summary>
    /// An instance carries the editable options. The static routines below work on shared INI
    /// status without needing an instance.
    /// </summary>
    public class AI_ELSTER_Settings
    {
        /// <summary>
        /// Used when the status-day interval is first set and as the fallback when reading
        /// SendenStatusTage from the INI.
        /// </summary>
        private const int s_iEMailHinweis_SendenStatusTageDefault = 7;
        /// <summary>
        /// Upper bound for the status-day interval. The property never reads or stores a value
        /// outside 1 to this cap.
        /// </summary>
        private const int s_iEMailHinweis_SendenStatusTageMax = 14;
        /// <summary>
        /// INI path used only by the instance members. The static status members use s_strIniDatei
        /// instead.
        /// </summary>
        private string m_strIniDatei = "";
        public int KomplettExport_AusserbetriebnahmeAS_MaxTage { get; set; } = 30;
        public bool DeltaExport_AusserbetriebnahmeAS_TSEDatenFallbackJN { get; set; } = true;

        /// <summary>
        /// The mode is kept as a plain int in StartCenterHinweis_Modus. checkStartCenterHinweisJN
        /// treats any int outside these five values like ALLE_BENUTZER.
        /// </summary>
        public enum EStartCenterHinweis_Modus { KEIN_HINWEIS = 0, ALLE_BENUTZER = 1, NUR_BENUTZER_MIT_FIBU = 2, BENUTZER_WHITELIST = 3, BENUTZER_BLACKLIST = 4 }
        /// <summary>
        /// Stored as an int so any number from the INI loads without conversion. Only modes 3 and 4
        /// make the user list meaningful.
        /// </summary>
        public int StartCenterHinweis_Modus { get; set; } = (int)EStartCenterHinweis_Modus.ALLE_BENUTZER;
        /// <summary>
        /// User ids for the whitelist or blacklist modes. When loaded from the INI the list holds
        /// only positive, distinct ids.
        /// </summary>
        public List<int> StartCenterHinweis_ListeBenutzer { get; set; } = new List<int>();

        public string EMailHinweis_Empfaenger { get; set; } = "";
        public string EMailHinweis_Kopie { get; set; } = "";
        /// <summary>
        /// Backing field for EMailHinweis_SendenStatusTage. The setter always keeps it within 1 to
        /// 14.
        /// </summary>
        private int m_iEMailHinweis_SendenStatusTage = 7;
        public string EMailHinweis_Absender { get; set; } = "";
        public string EMailHinweis_SMTPServer { get; set; } = "";
        public string EMailHinweis_Anmeldename { get; set; } = "";
        public string EMailHinweis_Passwort { get; set; } = "";
        public int EMailHinweis_SMTPPort { get; set; } = 25;
        public bool EMailHinweis_SMTPSSL { get; set; } = false;
        public bool EMailHinweis_HTML { get; set; } = true;
        /// <summary>
        /// Stores the path, sets the status-day default through the clamping setter, then overlays
        /// whatever the INI file holds.
        /// </summary>
        public AI_ELSTER_Settings(string strIniDatei)
        {
            m_strIniDatei = strIniDatei;
            EMailHinweis_SendenStatusTage = s_iEMailHinweis_SendenStatusTageDefault;
            leseIni();
        }

        public bool EMailHinweis_SendenJN { get; set; }
        /// <summary>
        /// Clamps to 1..14 on both write and read. For example 0 becomes 1, 30 becomes 14 and 7
        /// stays 7.
        /// </summary>
        public int EMailHinweis_SendenStatusTage
        {
            get { return Math.Min(Math.Max(1, m_iEMailHinweis_SendenStatusTage), s_iEMailHinweis_SendenStatusTageMax); }
            set { m_iEMailHinweis_SendenStatusTage = Math.Min(Math.Max(1, value), s_iEMailHinweis_SendenStatusTageMax); ; }
        }

        /// <summary>
        /// Loads every instance option from m_strIniDatei. Each call hands GetIni the property's
        /// current value, or an empty string for text keys, as the default.
        /// </summary>
        private void leseIni()
        {
            // Without the file, all properties keep their initializer values.
            if (!File.Exists(m_strIniDatei)) { return; }
            KomplettExport_AusserbetriebnahmeAS_MaxTage = MiroRo.MiroRoNET.GetIni("KomplettExport", "AusserbetriebnahmeAS_MaxTage", KomplettExport_AusserbetriebnahmeAS_MaxTage, m_strIniDatei);
            // Booleans are stored as 1 or 0. Only a stored value of exactly 1 reads back as true.
            DeltaExport_AusserbetriebnahmeAS_TSEDatenFallbackJN = MiroRo.MiroRoNET.GetIni("DeltaExport", "AusserbetriebnahmeAS_TSEDatenFallbackJN", DeltaExport_AusserbetriebnahmeAS_TSEDatenFallbackJN ? 1 : 0, m_strIniDatei) == 1;

            StartCenterHinweis_Modus = MiroRo.MiroRoNET.GetIni("StartCenterHinweis", "Modus", StartCenterHinweis_Modus, m_strIniDatei);
            // Cleared first so the list reflects only the file. In modes other than whitelist or
            // blacklist it stays empty.
            StartCenterHinweis_ListeBenutzer.Clear();
            if (AuswahlBenutzerJN(StartCenterHinweis_Modus))
            {
                // The list is a comma-separated string. Empty entries from doubled or trailing
                // commas are dropped.
                foreach (string strBenutzer in MiroRo.MiroRoNET.GetIni("StartCenterHinweis", "ListeBenutzer", "", m_strIniDatei).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int iBenutzer;
                    // Keeps only positive integers and skips repeats. For example "3,,5,x,3,-1"
                    // yields [3, 5].
                    if (int.TryParse(strBenutzer, out iBenutzer) && iBenutzer > 0 && !StartCenterHinweis_ListeBenutzer.Contains(iBenutzer)) { StartCenterHinweis_ListeBenutzer.Add(iBenutzer); }
                }
            }

            EMailHinweis_SendenJN = MiroRoNET.GetIni("EMailHinweis", "SendenJN", EMailHinweis_SendenJN ? 1 : 0, m_strIniDatei) == 1;
            // Goes through the clamping setter, so an out-of-range INI value is stored already
            // limited to 1..14.
            EMailHinweis_SendenStatusTage = MiroRoNET.GetIni("EMailHinweis", "SendenStatusTage", s_iEMailHinweis_SendenStatusTageDefault, m_strIniDatei);
            EMailHinweis_Empfaenger = MiroRoNET.GetIni("EMailHinweis", "Empfaenger", "", m_strIniDatei);
            EMailHinweis_Kopie = MiroRoNET.GetIni("EMailHinweis", "Kopie", "", m_strIniDatei);
            EMailHinweis_Absender = MiroRoNET.GetIni("EMailHinweis", "Absender", "", m_strIniDatei);
            EMailHinweis_SMTPServer = MiroRoNET.GetIni("EMailHinweis", "SMTPServer", "", m_strIniDatei);
            EMailHinweis_Anmeldename = MiroRoNET.GetIni("EMailHinweis", "Anmeldename", "", m_strIniDatei);
            EMailHinweis_Passwort = MiroRoNET.GetIni("EMailHinweis", "Passwort", "", m_strIniDatei);
            EMailHinweis_SMTPPort = MiroRoNET.GetIni("EMailHinweis", "SMTPPort", EMailHinweis_SMTPPort, m_strIniDatei);
            EMailHinweis_SMTPSSL = MiroRoNET.GetIni("EMailHinweis", "SMTPSSL", EMailHinweis_SMTPSSL ? 1 : 0, m_strIniDatei) == 1;
            EMailHinweis_HTML = MiroRoNET.GetIni("EMailHinweis", "HTML", EMailHinweis_HTML ? 1 : 0, m_strIniDatei) == 1;
        }

        /// <summary>
        /// Writes every instance option back to m_strIniDatei, using the same sections, keys and
        /// 1/0 encoding that leseIni reads.
        /// </summary>
        public void schreibeIni()
        {
            MiroRoNET.SetIni(KomplettExport_AusserbetriebnahmeAS_MaxTage, "KomplettExport", "AusserbetriebnahmeAS_MaxTage", m_strIniDatei);
            MiroRoNET.SetIni(DeltaExport_AusserbetriebnahmeAS_TSEDatenFallbackJN ? 1 : 0, "DeltaExport", "AusserbetriebnahmeAS_TSEDatenFallbackJN", m_strIniDatei);

            MiroRoNET.SetIni(StartCenterHinweis_Modus, "StartCenterHinweis", "Modus", m_strIniDatei);
            string strStartCenterHinweis_ListeBenutzer = "";
            // Outside whitelist or blacklist mode the key is written as an empty string, which
            // clears any user ids left in the file.
            if (AuswahlBenutzerJN(StartCenterHinweis_Modus))
            {
                // Each id is followed by a comma and the last comma is trimmed. For example [3, 5]
                // becomes "3,5".
                foreach (int iBenutzer in StartCenterHinweis_ListeBenutzer) { strStartCenterHinweis_ListeBenutzer += iBenutzer.ToString() + ","; }
                strStartCenterHinweis_ListeBenutzer = strStartCenterHinweis_ListeBenutzer.TrimEnd(new char[] { ',' });
            }
            MiroRoNET.SetIni(strStartCenterHinweis_ListeBenutzer, "StartCenterHinweis", "ListeBenutzer", m_strIniDatei);

            MiroRoNET.SetIni(EMailHinweis_SendenJN ? 1 : 0, "EMailHinweis", "SendenJN", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_SendenStatusTage, "EMailHinweis", "SendenStatusTage", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_Empfaenger, "EMailHinweis", "Empfaenger", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_Kopie, "EMailHinweis", "Kopie", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_Absender, "EMailHinweis", "Absender", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_SMTPServer, "EMailHinweis", "SMTPServer", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_Anmeldename, "EMailHinweis", "Anmeldename", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_Passwort, "EMailHinweis", "Passwort", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_SMTPPort, "EMailHinweis", "SMTPPort", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_SMTPSSL ? 1 : 0, "EMailHinweis", "SMTPSSL", m_strIniDatei);
            MiroRoNET.SetIni(EMailHinweis_HTML ? 1 : 0, "EMailHinweis", "HTML", m_strIniDatei);
        }

        /// <summary>
        /// Decides whether the start center shows the ELSTER hint for a user. bFallbackHinweis is
        /// set to true only on the final path, when the hint is shown even though the mode alone
        /// would not show it.
        /// </summary>
        public bool checkStartCenterHinweisJN(int iUserID, bool bSperreFibu, out bool bFallbackHinweis)
        {
            bFallbackHinweis = false;
            bool bJN;

            // User ids 0 and int.MaxValue always get the hint, whatever the mode.
            if (iUserID == 0 || iUserID == int.MaxValue) { return true; }

            switch (StartCenterHinweis_Modus)
            {
                case (int)EStartCenterHinweis_Modus.KEIN_HINWEIS: bJN = false; break;
                case (int)EStartCenterHinweis_Modus.ALLE_BENUTZER: bJN = true; break;
                case (int)EStartCenterHinweis_Modus.NUR_BENUTZER_MIT_FIBU: bJN = !bSperreFibu; break;
                case (int)EStartCenterHinweis_Modus.BENUTZER_WHITELIST: bJN = StartCenterHinweis_ListeBenutzer.Contains(iUserID); break;
                case (int)EStartCenterHinweis_Modus.BENUTZER_BLACKLIST: bJN = !StartCenterHinweis_ListeBenutzer.Contains(iUserID); break;
                // Any mode number outside the enum shows the hint.
                default: bJN = true; break;
            }

            // When the mode itself selects the user, no timestamps are checked.
            if (bJN) { return true; }

            // With no start-center hint and no e-mail notice configured, the fallback cannot
            // apply.
            if (StartCenterHinweis_Modus == (int)EStartCenterHinweis_Modus.KEIN_HINWEIS && !EMailHinweis_SendenJN) { return false; }

            string strTimestamp_DeltaExportOffen = getDeltaExportCheck_DeltaExportOffen_Timestamp();
            string strTimestamp_ListeAktuellFehler = getDeltaExportCheck_ListeAktuellFehler_Timestamp();
            string strTimestamp_ListeExportFehler = getDeltaExportCheck_ListeExportFehler_Timestamp();

            // Picks the earlier of the two list-error timestamps, ignoring empty ones. String
            // comparison follows time order because both are fixed-width yyyyMMddHHmmss.
            string strTimestamp_Auffaelligkeit = strTimestamp_ListeExportFehler != string.Empty && (strTimestamp_ListeAktuellFehler == string.Empty || String.Compare(strTimestamp_ListeExportFehler, strTimestamp_ListeAktuellFehler) <= 0) ? strTimestamp_ListeExportFehler : strTimestamp_ListeAktuellFehler;
            // Folds in the open delta-export timestamp. The result is the earliest non-empty of
            // the three, or empty if none is set.
            strTimestamp_Auffaelligkeit = strTimestamp_DeltaExportOffen != string.Empty && (strTimestamp_Auffaelligkeit == string.Empty || String.Compare(strTimestamp_DeltaExportOffen, strTimestamp_Auffaelligkeit) <= 0) ? strTimestamp_DeltaExportOffen : strTimestamp_Auffaelligkeit;

            // No recorded anomaly means no fallback hint.
            if (strTimestamp_Auffaelligkeit == string.Empty) { return false; }

            string strTimestamp_10_Tage_her = getELSTERNow().AddDays(-10).ToString("yyyyMMddHHmmss");
            // An anomaly first seen within the last 10 days does not yet trigger the fallback.
            if (String.Compare(strTimestamp_Auffaelligkeit, strTimestamp_10_Tage_her) >= 0) { return false; }

            bool bEMailOK = false;
            if (EMailHinweis_SendenJN)
            {
                // The window is the status interval plus 2 days. With the default of 7, an e-mail
                // acknowledged within the last 9 days suppresses the fallback.
                string strTimestamp_Senden = getELSTERNow().AddDays(-1 * EMailHinweis_SendenStatusTage - 2).ToString("yyyyMMddHHmmss");
                bEMailOK = string.Compare(getDeltaExportCheck_EMailOK_Timestamp(), strTimestamp_Senden) >= 0;
            }
            // When the e-mail check does not suppress the hint and a start-center mode is active,
            // an acknowledgment of the start-center hint by any user within the last 10 days also
            // suppresses it.
            if (!bEMailOK & StartCenterHinweis_Modus != (int)EStartCenterHinweis_Modus.KEIN_HINWEIS)
            {
                bEMailOK = string.Compare(getDeltaExportCheck_StartCenterHinweisOK_Timestamp(), strTimestamp_10_Tage_her) >= 0;
            }
            // A recent e-mail or acknowledgment means the anomaly is already known, so no fallback
            // is shown.
            if (bEMailOK) { return false; }

            // Shown when the earliest anomaly is older than 20 days, or for any user without the
            // Fibu lock. Between 10 and 20 days a Fibu-locked user is spared.
            bFallbackHinweis = String.Compare(strTimestamp_Auffaelligkeit, getELSTERNow().AddDays(-20).ToString("yyyyMMddHHmmss")) < 0 || !bSperreFibu;
            return bFallbackHinweis;
        }

        /// <summary>
        /// Tells whether the next status e-mail is due. It returns true when no hint e-mail has
        /// been recorded or the last e-mail timestamp cannot be parsed.
        /// </summary>
        public bool checkEMailHinweisStatusSenden()
        {
            if (getDeltaExportCheck_EMailHinweisOK_Timestamp() == string.Empty) { return true; }

            string strTimestamp_Datum = getDeltaExportCheck_EMailOK_Timestamp();
            // The date of the last recorded e-mail of either kind is what is compared. The time of
            // day is dropped.
            DateTime dtTimestamp; if (!MiroRo.Misc.AI_GlobaleFunktionenCS.Timestamp2DateTime(strTimestamp_Datum, out dtTimestamp)) { return true; }
            DateTime dtDatumLetzteMeldung = dtTimestamp.Date;

            // Uses the stored field, which the setter has already clamped to 1..14.
            DateTime dtTimestamp_Senden = getELSTERNow().AddDays(-1 * m_iEMailHinweis_SendenStatusTage);

            // Due once the interval has fully passed. With 7 days, an e-mail sent 7 days ago
            // returns true and one sent 6 days ago returns false.
            return dtDatumLetzteMeldung <= dtTimestamp_Senden.Date;
        }

        // Statische Routinen

        public static bool AuswahlBenutzerJN(int iStartCenterHinweis_Modus)
        {
            // True only for the whitelist and blacklist modes, the two that use
            // StartCenterHinweis_ListeBenutzer.
            return iStartCenterHinweis_Modus == (int)EStartCenterHinweis_Modus.BENUTZER_WHITELIST | iStartCenterHinweis_Modus == (int)EStartCenterHinweis_Modus.BENUTZER_BLACKLIST;
        }

        /// <summary>
        /// Resolved once when the type is initialized. Every static status getter and setter below
        /// uses this path.
        /// </summary>
        private static string s_strIniDatei = Misc.getIniDatei();

        /// <summary>
        /// The ID getters read with an empty-string default, so an unset key yields "".
        /// </summary>
        public static string getErstExport_ID() { return MiroRoNET.GetIni("ErstExport", "ID", "", s_strIniDatei); }
        public static void setErstExport_ID(string strID) { MiroRoNET.SetIni(strID, "ErstExport", "ID", s_strIniDatei); }

        public static string getDeltaExport_LastID() { return MiroRoNET.GetIni("DeltaExport", "LastID", "", s_strIniDatei); }
        public static void setDeltaExport_LastID(string strLastID) { MiroRoNET.SetIni(strLastID, "DeltaExport", "LastID", s_strIniDatei); }

        public static string getKomplettExport_LastID() { return MiroRoNET.GetIni("KomplettExport", "LastID", "", s_strIniDatei); }
        public static void setKomplettExport_LastID(string strLastID) { MiroRoNET.SetIni(strLastID, "KomplettExport", "LastID", s_strIniDatei); }

        /// <summary>
        /// Writes the given timestamp, or the effective current one when none is passed, and
        /// returns the value written so callers can reuse it.
        /// </summary>
        public static string setDeltaExportCheck_OK_Timestamp(string strTimestamp = null)
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "OK_Timestamp", s_strIniDatei);
            return strTimestamp;
        }
        public static string getDeltaExportCheck_OK_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "OK_Timestamp", "", s_strIniDatei); }

        public static string getDeltaExportCheck_Fehler_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "Fehler_Timestamp", "", s_strIniDatei); }
        public static string getDeltaExportCheck_Fehler_Text() { return MiroRoNET.GetIni("DeltaExportCheck", "Fehler_Text", "", s_strIniDatei); }
        /// <summary>
        /// Timestamp and text are always written together. A null timestamp means now, in the
        /// effective ELSTER time.
        /// </summary>
        public static void setDeltaExportCheck_Fehler(string strTimestamp = null, string strText = "")
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "Fehler_Timestamp", s_strIniDatei);
            MiroRoNET.SetIni(strText, "DeltaExportCheck", "Fehler_Text", s_strIniDatei);
        }
        /// <summary>
        /// Clears both error keys together, keeping them consistent with
        /// setDeltaExportCheck_Fehler.
        /// </summary>
        public static void resetDeltaExportCheck_Fehler()
        {
            MiroRoNET.SetIni("", "DeltaExportCheck", "Fehler_Timestamp", s_strIniDatei);
            MiroRoNET.SetIni("", "DeltaExportCheck", "Fehler_Text", s_strIniDatei);
        }

        public static string getDeltaExportCheck_DeltaExportOffen_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "DeltaExportOffen_Timestamp", "", s_strIniDatei); }
        /// <summary>
        /// Passing an empty string clears the key. That is how the reset methods below remove a
        /// timestamp.
        /// </summary>
        public static void setDeltaExportCheck_DeltaExportOffen_Timestamp(string strTimestamp = null)
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "DeltaExportOffen_Timestamp", s_strIniDatei);
        }

        public static void setDeltaExportCheck_ListeAktuellFehler_Timestamp(string strTimestamp = null)
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "ListeAktuellFehler_Timestamp", s_strIniDatei);
        }
        public static string getDeltaExportCheck_ListeAktuellFehler_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "ListeAktuellFehler_Timestamp", "", s_strIniDatei); }

        public static void setDeltaExportCheck_ListeExportFehler_Timestamp(string strTimestamp = null)
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "ListeExportFehler_Timestamp", s_strIniDatei);
        }
        public static string getDeltaExportCheck_ListeExportFehler_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "ListeExportFehler_Timestamp", "", s_strIniDatei); }

        /// <summary>
        /// For each flag that is true, records when that anomaly was first seen. An existing
        /// timestamp is kept unless bUpdate is true. Returns true if any key was written.
        /// </summary>
        public static bool setDeltaExportCheck_OK_Timestamps(bool bDeltaExportOffen, bool bListeAktuellFehler, bool bListeExportFehler, string strTimestamp = null, bool bUpdate = false)
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            bool bResult = false;

            // The | evaluates both operands, so the getter runs even when bUpdate alone would
            // decide.
            if (bDeltaExportOffen && (getDeltaExportCheck_DeltaExportOffen_Timestamp() == string.Empty | bUpdate)) { bResult = true; setDeltaExportCheck_DeltaExportOffen_Timestamp(strTimestamp); }
            if (bListeAktuellFehler && (getDeltaExportCheck_ListeAktuellFehler_Timestamp() == string.Empty | bUpdate)) { bResult = true; setDeltaExportCheck_ListeAktuellFehler_Timestamp(strTimestamp); }
            if (bListeExportFehler && (getDeltaExportCheck_ListeExportFehler_Timestamp() == string.Empty | bUpdate)) { bResult = true; setDeltaExportCheck_ListeExportFehler_Timestamp(strTimestamp); }

            return bResult;
        }
        /// <summary>
        /// Clears the timestamp of each anomaly whose flag is false and returns true if any key was
        /// actually cleared.
        /// </summary>
        public static bool resetDeltaExportCheck_OK_Timestamps(bool bDeltaExportOffen, bool bListeAktuellFehler, bool bListeExportFehler)
        {
            bool bResult = false;

            if (!bDeltaExportOffen && getDeltaExportCheck_DeltaExportOffen_Timestamp() != string.Empty) { bResult = true; setDeltaExportCheck_DeltaExportOffen_Timestamp(""); }
            if (!bListeAktuellFehler && getDeltaExportCheck_ListeAktuellFehler_Timestamp() != string.Empty) { bResult = true; setDeltaExportCheck_ListeAktuellFehler_Timestamp(""); }
            if (!bListeExportFehler && getDeltaExportCheck_ListeExportFehler_Timestamp() != string.Empty) { bResult = true; setDeltaExportCheck_ListeExportFehler_Timestamp(""); }

            // Only when something was cleared and no anomaly remains is the notification state
            // reset, so a later anomaly starts a fresh cycle.
            if (bResult && !bDeltaExportOffen && !bListeAktuellFehler && !bListeExportFehler)
            {
                resetDeltaExportCheck_StartCenterHinweisOK();

                setDeltaExportCheck_EMailHinweisOK_Timestamp("");
                // The general e-mail timestamp falls back to the last status e-mail, so hint
                // e-mails no longer count for the status interval.
                setDeltaExportCheck_EMailOK_Timestamp(getDeltaExportCheck_EMailStatusOK_Timestamp());
            }

            return bResult;
        }

        /// <summary>
        /// Records that a user acknowledged the start-center hint, both as a global timestamp and
        /// in the per-user map. Ids 0 and int.MaxValue are ignored.
        /// </summary>
        public static void setDeltaExportCheck_StartCenterHinweisOK(int iUserID, string strTimestamp = null)
        {
            if (iUserID == 0 || iUserID == int.MaxValue) { return; }

            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            setDeltaExportCheck_StartCenterHinweisOK_Timestamp(strTimestamp);
            addDeltaExportCheck_StartCenterHinweisOK_BenutzerTimestamp(iUserID, strTimestamp);
        }
        public static string getDeltaExportCheck_StartCenterHinweisOK_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "StartCenterHinweisOK_Timestamp", "", s_strIniDatei); }
        private static void setDeltaExportCheck_StartCenterHinweisOK_Timestamp(string strTimestamp) { MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "StartCenterHinweisOK_Timestamp", s_strIniDatei); }

        private static void setDeltaExportCheck_StartCenterHinweisOK_BenutzerTimestamp(string strBenutzerTimestamp) { MiroRoNET.SetIni(strBenutzerTimestamp, "DeltaExportCheck", "StartCenterHinweisOK_BenutzerTimestamp", s_strIniDatei); }

        /// <summary>
        /// Returns the per-user acknowledgment map stored as JSON. It is empty when the key is
        /// blank or not wrapped in braces, and null when the JSON cannot be parsed.
        /// </summary>
        public static SortedList<int, string> getDeltaExportCheck_StartCenterHinweisOK_BenutzerTimestamp()
        {
            SortedList<int, string> lstBenutzerTimestamp = new SortedList<int, string>();
            string strBenutzerTimestamp = MiroRoNET.GetIni("DeltaExportCheck", "StartCenterHinweisOK_BenutzerTimestamp", "", s_strIniDatei);
            if (strBenutzerTimestamp != string.Empty && strBenutzerTimestamp.StartsWith("{") && strBenutzerTimestamp.EndsWith("}"))
            {
                try { lstBenutzerTimestamp = JsonConvert.DeserializeObject<SortedList<int, string>>(strBenutzerTimestamp); }
                catch { lstBenutzerTimestamp = null; }
            }
            return lstBenutzerTimestamp;
        }
        /// <summary>
        /// Read-modify-write of the per-user map. It adds the user or overwrites the earlier
        /// timestamp, then stores the whole map again.
        /// </summary>
        private static void addDeltaExportCheck_StartCenterHinweisOK_BenutzerTimestamp(int iUserID, string strTimestamp)
        {
            if (iUserID == int.MaxValue) { iUserID = 0; }

            SortedList<int, string> lstBenutzerTimestamp = getDeltaExportCheck_StartCenterHinweisOK_BenutzerTimestamp();
            // A null map from unreadable JSON is replaced by an empty one, so the stored value is
            // overwritten with just this entry.
            if (lstBenutzerTimestamp == null) { lstBenutzerTimestamp = new SortedList<int, string>(); }

            if (lstBenutzerTimestamp.ContainsKey(iUserID)) { lstBenutzerTimestamp[iUserID] = strTimestamp; }
            else { lstBenutzerTimestamp.Add(iUserID, strTimestamp); }

            // Stored on one line without indentation, which keeps the JSON in a single INI value.
            setDeltaExportCheck_StartCenterHinweisOK_BenutzerTimestamp(JsonConvert.SerializeObject(lstBenutzerTimestamp, Formatting.None));
        }
        /// <summary>
        /// Clears both the global and the per-user acknowledgment. The getter then returns an empty
        /// map.
        /// </summary>
        private static void resetDeltaExportCheck_StartCenterHinweisOK()
        {
            setDeltaExportCheck_StartCenterHinweisOK_Timestamp("");
            setDeltaExportCheck_StartCenterHinweisOK_BenutzerTimestamp("");
        }

        /// <summary>
        /// Time of the last e-mail of either kind. The check methods compare against this.
        /// </summary>
        public static string getDeltaExportCheck_EMailOK_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailOK_Timestamp", "", s_strIniDatei); }
        private static void setDeltaExportCheck_EMailOK_Timestamp(string strTimestamp) { MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "EMailOK_Timestamp", s_strIniDatei); }

        /// <summary>
        /// The three EMailOK_* keys hold the anomaly timestamps as they were when the last e-mail
        /// was recorded.
        /// </summary>
        public static string getDeltaExportCheck_EMailOK_DeltaExportOffen_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailOK_DeltaExportOffen_Timestamp", "", s_strIniDatei); }
        private static void setDeltaExportCheck_EMailOK_DeltaExportOffen_Timestamp(string strTimestamp) { MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "EMailOK_DeltaExportOffen_Timestamp", s_strIniDatei); }

        public static string getDeltaExportCheck_EMailOK_ListeAktuellFehler_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailOK_ListeAktuellFehler_Timestamp", "", s_strIniDatei); }
        private static void setDeltaExportCheck_EMailOK_ListeAktuellFehler_Timestamp(string strTimestamp) { MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "EMailOK_ListeAktuellFehler_Timestamp", s_strIniDatei); }

        public static string getDeltaExportCheck_EMailOK_ListeExportFehler_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailOK_ListeExportFehler_Timestamp", "", s_strIniDatei); }
        private static void setDeltaExportCheck_EMailOK_ListeExportFehler_Timestamp(string strTimestamp) { MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "EMailOK_ListeExportFehler_Timestamp", s_strIniDatei); }

        public static string getDeltaExportCheck_EMailHinweisOK_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailHinweisOK_Timestamp", "", s_strIniDatei); }
        private static void setDeltaExportCheck_EMailHinweisOK_Timestamp(string strTimestamp) { MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "EMailHinweisOK_Timestamp", s_strIniDatei); }

        public static string getDeltaExportCheck_EMailStatusOK_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailStatusOK_Timestamp", "", s_strIniDatei); }
        private static void setDeltaExportCheck_EMailStatusOK_Timestamp(string strTimestamp) { MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "EMailStatusOK_Timestamp", s_strIniDatei); }

        /// <summary>
        /// Records a successful e-mail. A null timestamp means the effective now.
        /// </summary>
        public static void setDeltaExportCheck_EMailOK_Timestamp(bool bStatusEMail, string strTimestamp = null)
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }

            setDeltaExportCheck_EMailOK_Timestamp(strTimestamp);

            // Status e-mails and hint e-mails each get their own timestamp in addition to the
            // shared EMailOK timestamp.
            if (bStatusEMail) { setDeltaExportCheck_EMailStatusOK_Timestamp(strTimestamp); }
            else { setDeltaExportCheck_EMailHinweisOK_Timestamp(strTimestamp); }

            // Snapshots the current anomaly timestamps so they can later be compared with the
            // state at sending time.
            setDeltaExportCheck_EMailOK_DeltaExportOffen_Timestamp(getDeltaExportCheck_DeltaExportOffen_Timestamp());
            setDeltaExportCheck_EMailOK_ListeAktuellFehler_Timestamp(getDeltaExportCheck_ListeAktuellFehler_Timestamp());
            setDeltaExportCheck_EMailOK_ListeExportFehler_Timestamp(getDeltaExportCheck_ListeExportFehler_Timestamp());

            // A successful send clears the e-mail error time and resets its counter to 0.
            MiroRoNET.SetIni("", "DeltaExportCheck", "EMailFehler_Timestamp", s_strIniDatei);
            MiroRoNET.SetIni(0, "DeltaExportCheck", "EMailFehler_Anzahl", s_strIniDatei);
        }

        public static string getDeltaExportCheck_EMailFehler_Timestamp() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailFehler_Timestamp", "", s_strIniDatei); }
        public static int getDeltaExportCheck_EMailFehler_Anzahl() { return MiroRoNET.GetIni("DeltaExportCheck", "EMailFehler_Anzahl", 0, s_strIniDatei); }
        /// <summary>
        /// Records a failed e-mail. Each call increments EMailFehler_Anzahl by one until a
        /// successful send resets it.
        /// </summary>
        public static void setDeltaExportCheck_EMailFehler_Timestamp(string strTimestamp = null)
        {
            if (strTimestamp == null) { strTimestamp = getELSTERNowTimestamp(); }
            MiroRoNET.SetIni(strTimestamp, "DeltaExportCheck", "EMailFehler_Timestamp", s_strIniDatei);
            MiroRoNET.SetIni(MiroRoNET.GetIni("DeltaExportCheck", "EMailFehler_Anzahl", 0, s_strIniDatei) + 1, "DeltaExportCheck", "EMailFehler_Anzahl", s_strIniDatei);
        }

        /// <summary>
        /// Cache for the optional date override. null means not read yet, and "" means read but
        /// absent or invalid.
        /// </summary>
        private static string s_strELSTERNowDatumISO = null;
        private static DateTime s_dtELSTERNowDatum = DateTime.MinValue;
        /// <summary>
        /// Formats the effective now as yyyyMMddHHmmss, the form every timestamp key in this class
        /// uses.
        /// </summary>
        public static string getELSTERNowTimestamp() { leseIniELSTERNowDatum(); return getELSTERNow().ToString("yyyyMMddHHmmss"); }
        /// <summary>
        /// Returns DateTime.Now unless an override date is configured. In that case it keeps the
        /// override's day and takes the current hour, minute and second.
        /// </summary>
        public static DateTime getELSTERNow()
        {
            leseIniELSTERNowDatum();
            DateTime dtNow = DateTime.Now;
            if (s_dtELSTERNowDatum == DateTime.MinValue) { return dtNow; }
            // Milliseconds are dropped here, which does not matter for the second-precision
            // timestamps built from this.
            return new DateTime(s_dtELSTERNowDatum.Year, s_dtELSTERNowDatum.Month, s_dtELSTERNowDatum.Day, dtNow.Hour, dtNow.Minute, dtNow.Second);
        }
        /// <summary>
        /// Reads the override date from the Allgemein section once and caches it. It is read again
        /// only when bRefresh is true.
        /// </summary>
        private static void leseIniELSTERNowDatum(bool bRefresh = false)
        {
            if (bRefresh) { s_strELSTERNowDatumISO = null; s_dtELSTERNowDatum = DateTime.MinValue; }
            if (s_strELSTERNowDatumISO == null)
            {
                // Reads through Misc.getIniDatei() on each load rather than the cached
                // s_strIniDatei.
                s_strELSTERNowDatumISO = MiroRoNET.GetIni("Allgemein", "ELSTERHeuteDatumISO", "", Misc.getIniDatei());
                // An unparsable or throwing value is cached as "" with DateTime.MinValue, so
                // getELSTERNow falls back to the real date without reading the INI again.
                try { if (!MiroRo.Misc.AI_GlobaleFunktionenCS.DatumISO2DateTime(s_strELSTERNowDatumISO, out s_dtELSTERNowDatum)) { s_strELSTERNowDatumISO = ""; s_dtELSTERNowDatum = DateTime.MinValue; } }
                catch { s_strELSTERNowDatumISO = ""; s_dtELSTERNowDatum = DateTime.MinValue; }
            }
        }
        /// <summary>
        /// Returns only the date part of the effective now as yyyyMMdd.
        /// </summary>
        public static string getELSTERNowDatumISO(bool bRefresh = false) { return getELSTERNow().ToString("yyyyMMdd"); }
    }
}
