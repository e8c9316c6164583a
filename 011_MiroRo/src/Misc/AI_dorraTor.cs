/*
 * Imports sales and returns from interface files, taken either from a local directory or from a
 * server over FTP, FTPS or SFTP. The files are downloaded first in the server case. Both entry
 * points hold an AI_Zaehler counter for the whole run and resolve the INI section from the caller
 * or the mode. They hand the file list to insertVk and finally purge old archived files with
 * loescheVerarbeitet. insertVk parses each file in the layout of its mode, turns every position
 * into one common column layout and passes it to insertLine, which resolves article and size,
 * register, branch, price, time and currency and inserts through AI_KasseVerkauf. After each file
 * insertVk moves it into a time-stamped Verarbeitet or Fehler subfolder, can send a notification
 * mail, and writes all progress and errors to the protocol through addText.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Mail;
using System.ServiceModel;
using System.Windows.Forms;

using TaldeVik;

namespace MiroRo.Misc
{
    /// <summary>
    /// Schnittstelle Orchestrator
    /// </summary>
    public class AI_dorraTor : AI_Modell
    {
        /// <summary>
        /// iModus takes one of these values and selects the file mask, the parser branch in
        /// insertVk, the lookup and bon-ID rules in insertLine and, through getIniSection, the INI
        /// section. No constant has the value 1, and getIniSection maps any number without its own
        /// case to GlobalIniSection.
        /// </summary>
        public const int ModusMaster24 = 0;                 // Master24
        public const int ModusAlrovanMarkplatz = 2;           // Alrovan Marktplatz 
        public const int ModusShopfair24 = 3;               // Shopfair24
        public const int ModusRieker24 = 4;                 // Rieker24
        public const int ModusElvarelPlenty = 5;               // Elvarel-Plenty
        public const int ModusDALTETECPlenty = 6;                // DALTETEC-Plenty
        public const int ModusRundS_TB = 7;                 // RundS_TB-Schnittstelle
        /// <summary>
        /// Standard mode reads comma-separated rows of at least 10 columns in which the bon ID is
        /// optional; insertVk also hands every converted ModusRundS_TB position to insertLine under
        /// this mode.
        /// </summary>
        public const int ModusStandard = 99;                // Standard

        /// <summary>
        /// Dateiendung um zu pruefen, ob die Datei eine Schnittstellendatei ist.
        /// </summary>
        public static string MyFileExt { get { return ".orc"; } }

        /// <summary>
        /// Dateiendung um zu pruefen, ob die Datei eine Schnittstellendatei ist.
        /// </summary>
        public static string MyFileExtUpper { get { return ".ORC"; } }

        /// <summary>
        /// Globaler INI-Abschnitt
        /// </summary>
        public static string GlobalIniSection { get { return "Orchestrator"; } }

        /// <summary>
        /// Globaler INI-Abschnitt Alrovan Markplatz. 
        /// </summary>
        public static string GlobalIniSectionAlrovan { get { return "AlrovanMarktplatz"; } }

        /// <summary>
        /// Globaler INI-Abschnitt Shopfair24. 
        /// </summary>
        public static string GlobalIniSectionShopfair24 { get { return "Shopfair24"; } }

        /// <summary>
        /// Globaler INI-Abschnitt Rieker24. 
        /// </summary>
        public static string GlobalIniSectionRieker24 { get { return "Rieker24"; } }

        /// <summary>
        /// Globaler INI-Abschnitt Elvarel-Plenty. 
        /// </summary>
        public static string GlobalIniSectionElvarelPlenty { get { return "ElvarelPlenty"; } }

        /// <summary>
        /// Globaler INI-Abschnitt DALTETEC-Plenty. 
        /// </summary>
        public static string GlobalIniSectionDALTETECPlenty { get { return "DALTETECPlenty"; } }

        /// <summary>
        /// Globaler INI-Abschnitt Schnittstelle RundS_TB
        /// </summary>
        public static  string GlobalIniSectionRundS_TB { get { return "RundS_TB"; } }

        /// <summary>
        /// Globaler INI-Abschnitt Schnittstelle Standardformat
        /// </summary>
        public static string GlobalIniSectionStandard {  get { return "UmsatzimportSTD"; } }

        /// <summary>
        /// Destruktor 
        /// </summary>
        ~AI_dorraTor()
        {
            // The finalizer passes true, so closeDateien can be reached from here as well as from
            // an explicit Dispose; the disposed flag in Dispose(bool) limits the work to one run.
            Dispose(true);
        }

        /// <summary>
        /// Runs closeDateien only when disposing is true and only on the first call; any later call
        /// finds the flag set and does nothing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    // closeDateien has an empty body in this class, so disposing here only ends up
                    // setting the flag.
                    closeDateien();
                }
                m_bDisposed = true;
            }
        }

        /// <summary>
        /// Methode um die Dateien zu schließen.
        /// </summary>
        public override void closeDateien()
        {
        }

        /// <summary>
        /// Einfuegen der Verkaeufe und Ruecknahmen aus einem Verzeichnis
        /// </summary>
        /// <param name="ParentForm">Parentform.</param>
        /// <param name="strDirectory">Verzeichnis.</param>
        /// <param name="iModus">Schnittstellenmodus.</param>
        /// <param name="strSectionInGlobalINI">Bereich im HIS.INI.</param>
        /// <returns>True, wenn ok.</returns>
        public static bool insertVkFromDir(Form ParentForm, string strDirectory, int iModus = ModusMaster24, string strSectionInGlobalINI = null)
        {
            // The start line is written before the try, and the finally block writes the end line
            // on every exit, including the early return when another exchange is active and any
            // exception that leaves the method.
            addText(string.Format("Start Import Verkäufe und Rücknahmen von Verzeichnis \"{0}\"", strDirectory));
            try
            {
                // The counter for Datenaustausch_Orchestrator_VkReklG stays open for the whole
                // import and the using block disposes it on every exit. When istGueltig reports
                // false, the exchange is treated as already active and the method returns false
                // without touching any file. insertVkFromFTP requests the same counter ID.
                using (AI_Zaehler tableCounter = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.Datenaustausch_Orchestrator_VkReklG, true))
                {
                    if (!tableCounter.istGueltig())
                    {
                        addText("Datenaustausch bereits aktiv. Abruch.");
                        return false;
                    }

                    bool b = false;
                    // Directory.GetFileSystemEntries throws when the directory does not exist;
                    // there is no catch in this method, so such an exception leaves it after the
                    // finally has logged the end line.
                    string[] vStrFileNames = Directory.GetFileSystemEntries(strDirectory, string.Format("*{0}", MyFileExt));
                    // The file mask depends on the mode: Elvarel-Plenty takes every .csv file,
                    // RundS_TB only Salesreport*.csv, and all others the .orc extension.
                    if (iModus == ModusElvarelPlenty)
                    {
                        vStrFileNames = Directory.GetFileSystemEntries(strDirectory, "*.csv");
                    }
                    else if (iModus == ModusRundS_TB)
                    {
                        vStrFileNames = Directory.GetFileSystemEntries(strDirectory, "Salesreport*.csv");
                    }
                    // With no matching file insertVk is not called and b stays false, so an empty
                    // directory is reported to the caller as failure, while the cleanup below
                    // still runs.
                    if (vStrFileNames.Length > 0)
                    {
                        // The caller's section argument is passed on unchanged, possibly null, and
                        // insertVk resolves it with the same fallback.
                        b = insertVk(ParentForm, vStrFileNames, iModus, strSectionInGlobalINI);
                    }

                    string strINIbereich;
                    // A non-empty section from the caller wins over the mode's default section;
                    // null or an empty value falls back to getIniSection.
                    if (strSectionInGlobalINI != null && strSectionInGlobalINI.Length > 0)
                    {
                        strINIbereich = strSectionInGlobalINI;
                    }
                    else
                    {
                        strINIbereich = getIniSection(iModus);
                    }
                    // Cleanup runs after insertVk has moved this run's files away, so it only
                    // purges archived files older than LoeschTage in the Verarbeitet and Fehler
                    // subfolders; the CSV modes clean *.csv and all others *.orc.
                    if (iModus == ModusElvarelPlenty || iModus == ModusRundS_TB)
                    {
                        loescheVerarbeitet(strDirectory, ".csv", strINIbereich);
                    }
                    else
                    {
                        loescheVerarbeitet(strDirectory, MyFileExt, strINIbereich);
                    }
                    return b;
                }
            }
            finally
            {
                addText(string.Format("Ende Import Verkäufe und Rücknahmen von Verzeichnis \"{0}\"", strDirectory));
            }
        }

        /// <summary>
        /// Einfuegen der Verkaeufe und Ruecknahmen per FTP
        /// </summary>
        /// <param name="ParentForm">Parentform.</param>
        /// <param name="iModus">Schnittstellen-Modus.</param>
        /// <param name="strSectionInGlobalINI">Bereich im HIS.INI.</param>
        /// <returns>True, wenn ok.</returns>
        public static bool insertVkFromFTP(Form ParentForm, int iModus = ModusMaster24, string strSectionInGlobalINI = null)
        {
            addText("Start Import Verkäufe und Rücknahmen FTP");
            try
            {
                // Same counter ID as insertVkFromDir: when istGueltig is false the exchange is
                // treated as already active and nothing is downloaded or imported.
                using (AI_Zaehler tableCounter = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.Datenaustausch_Orchestrator_VkReklG, true))
                {
                    if (!tableCounter.istGueltig())
                    {
                        addText("Datenaustausch bereits aktiv. Abruch.");
                        return false;
                    }

                    string[] vStrSourceFilePath = null;

                    // FTP-Datei lesen von FTP-Server
                    string strINIbereich;
                    // The section resolved here is used for the connection keys below and is also
                    // passed to insertVk, so both read their settings from the same INI section.
                    if (strSectionInGlobalINI != null && strSectionInGlobalINI.Length > 0)
                    {
                        strINIbereich = strSectionInGlobalINI;
                    }
                    else
                    {
                        strINIbereich = getIniSection(iModus);
                    }
                    // DVZ, read below, is the local download directory; the paths handed to
                    // insertVk are built from it, and insertVk archives the files in subfolders
                    // beneath it.
                    string strServer = MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "Server", string.Empty).Trim();
                    // Port defaults to -1; the download calls replace any negative port with 21.
                    int iPort = MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "Port", -1);
                    string strBenutzer = MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "User", string.Empty).Trim();
                    string strPasswort = MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "Pwd", string.Empty).Trim();
                    // Passive mode is on unless Passiv holds a value other than 1.
                    bool bPasiv = (MiroRoNET.GetIniGlobal(strINIbereich, "Passiv", 1) == 1);
                    string strRemotePath = MiroRoNET.GetIniGlobal(strINIbereich, "RemoteDVZ", string.Empty).Trim();
                    // UseSecure selects the transport in the switch below: 1 is SFTP, 2 explicit
                    // FTPS, 3 implicit FTPS, and 0 or any other value plain FTP.
                    int iSecureVersion = MiroRoNET.GetIniGlobal(strINIbereich, "UseSecure", 0);
                    // The stored Fingerprint is passed to every download; it is only rewritten
                    // after a successful download that follows a connection test.
                    string strFingerprint = MiroRoNET.GetIniGlobal(strINIbereich, "Fingerprint", string.Empty);
                    string strLocalPath = MiroRoNET.GetIniGlobal(strINIbereich, "DVZ", string.Empty).Trim();
                    // Local directory, server, user and password must all be set, otherwise
                    // nothing is attempted; Port, RemoteDVZ, UseSecure and Fingerprint may stay
                    // empty and get defaults.
                    if (strLocalPath == string.Empty || strServer == string.Empty || strBenutzer == string.Empty || strPasswort == string.Empty)
                    {
                        addText("Die FTP-Zugangsdaten sind unvollständig. Bitte überprüfen.");
                        return false;
                    }

                    MiroRo.AI_FTP.Protocol theProtocol = MiroRo.AI_FTP.Protocol.Ftp;
                    MiroRo.AI_FTP.FtpSecure theSecureFTP = MiroRo.AI_FTP.FtpSecure.None;
                    // Example: UseSecure 2 leaves the protocol at Ftp and sets FtpSecure.Explicit;
                    // the retry further down is only tried for such TLS combinations and for SFTP,
                    // never for plain FTP.
                    switch (iSecureVersion)
                    {
                        case 1:
                            theProtocol = MiroRo.AI_FTP.Protocol.SFTP;
                            theSecureFTP = MiroRo.AI_FTP.FtpSecure.None;
                            break;
                        case 2:
                            theProtocol = MiroRo.AI_FTP.Protocol.Ftp;
                            theSecureFTP = MiroRo.AI_FTP.FtpSecure.Explicit;
                            break;
                        case 3:
                            theProtocol = MiroRo.AI_FTP.Protocol.Ftp;
                            theSecureFTP = MiroRo.AI_FTP.FtpSecure.Implicit;
                            break;
                        default:
                            theProtocol = MiroRo.AI_FTP.Protocol.Ftp;
                            theSecureFTP = MiroRo.AI_FTP.FtpSecure.None;
                            break;
                    }
                    // With error messages switched off, a failure is only reported through the
                    // return value and getExceptionMsg, which the error branch below writes to the
                    // protocol.
                    MiroRo.AI_FTP.setShowErrorMsg(false);

                    // Hole Schnittstellendaten von FTP-Server
                    List<string> remoteFTPFileNames = null;
                    // The checks below treat result 0 as a failed transfer and 1 as success.
                    int result = 0;
                    // The mask is Salesreport*.csv for ModusRundS_TB, *.csv for ModusElvarelPlenty
                    // and *.orc otherwise; an empty RemoteDVZ becomes the root path and a negative
                    // port 21. The two later calls repeat these arguments apart from the mask.
                    result = MiroRo.AI_FTP.GetFilesFromFTPServer(out remoteFTPFileNames, iModus == ModusRundS_TB ? "Salesreport*.csv" : string.Format("*{0}", iModus == ModusElvarelPlenty ? ".csv" : MyFileExt), strLocalPath, strServer, strBenutzer, strPasswort, strRemotePath.Length > 0 ? strRemotePath : "/", true, iPort >= 0 ? iPort : 21, bPasiv, theProtocol, theSecureFTP, 60000, strFingerprint);

                    // Beim SFTP-Protokoll ist beim ersten Verbinden häufig ein Timeout, beim zweiten Aufruf aber nicht. Aus diesem Grund wird hier auch beim zweiten Mal versucht den Fingerabdruck zu holen.
                    // Auch bei expliziten FTP-SSL-Verbindungen oder implizitem FTP-SSL wiederholt der FTP-Client die Verbindung beim dritten Mal erst, Aus diesem Grund wird hier auch beim zweiten Mal versucht den Fingerabdruck zu holen.
                    if (result == 0)
                    {
                        // Only SFTP and FTP with explicit or implicit TLS get a second attempt; a
                        // failed plain FTP connection goes straight to the error message below.
                        if (theProtocol == MiroRo.AI_FTP.Protocol.SFTP || (theProtocol == MiroRo.AI_FTP.Protocol.Ftp && theSecureFTP != MiroRo.AI_FTP.FtpSecure.None))
                        {
                            bool b_result = false;

                            // Test der Verbindung. Holen des Fingabdrucks. Wichtig ist hier, dass beim zweiten Test die Verbindung klappt.
                            if (MiroRo.AI_FTP.TestConnection(strServer, strBenutzer, strPasswort, iPort, bPasiv, theProtocol, theSecureFTP, ref strFingerprint, ref b_result) && b_result)
                            {
                                // Holen der Dateien
                                result = MiroRo.AI_FTP.GetFilesFromFTPServer(out remoteFTPFileNames, iModus == ModusRundS_TB ? "Salesreport*.csv" : string.Format("*{0}", iModus == ModusElvarelPlenty ? ".csv" : MyFileExt), strLocalPath, strServer, strBenutzer, strPasswort, strRemotePath.Length > 0 ? strRemotePath : "/", true, iPort >= 0 ? iPort : 21, bPasiv, theProtocol, theSecureFTP, 60000, strFingerprint);
                                // A result of 1 after the test means the retry worked, so the
                                // fingerprint that TestConnection returned by reference is written
                                // to the section's Fingerprint key, where later runs read it.
                                if (result == 1)
                                {
                                    MiroRo.MiroRoNET.SetIniGlobal(strFingerprint, strINIbereich, "Fingerprint");
                                }
                            }
                        }
                    }

                    // Dateiendung in Großbuchstaben versuchen (bei Elvarel-Plenty .CSV-Dateien).
                    if (result == 1 && remoteFTPFileNames.Count == 0 && iModus != ModusRundS_TB)
                    {
                        // Runs only when the listing succeeded but found nothing, and not for
                        // ModusRundS_TB, whose mask has no upper-case variant. If this attempt
                        // fails, result becomes 0 and the run ends with the connection error below
                        // even though the first listing worked.
                        result = MiroRo.AI_FTP.GetFilesFromFTPServer(out remoteFTPFileNames, string.Format("*{0}", iModus == ModusElvarelPlenty ? ".CSV" : MyFileExtUpper), strLocalPath, strServer, strBenutzer, strPasswort, strRemotePath.Length > 0 ? strRemotePath : "/", true, iPort >= 0 ? iPort : 21, bPasiv, theProtocol, theSecureFTP, 60000, strFingerprint);
                    }
                    // Any remaining 0 is a connection failure: the text from DBGetText is logged
                    // together with the AI_FTP exception message, and the method returns false
                    // without importing and without the cleanup.
                    if (result == 0)
                    {
                        // 113*2 = Verbindung zum Server kann nicht hergestellt werden. Bitte überprüfen Sie die Verbindungsdaten.
                        // Zuzueglich der Fehlermeldung.
                        addText(TaldeVik.DBCode.DBGetText(113, 2, 59, MiroRo.AI_FTP.getExceptionMsg()));
                        return false;
                    }

                    // Check, ob Dateien gefunden worden ist.
                    if (remoteFTPFileNames.Count == 0)
                    {
                        // An empty server directory counts as failure, and loescheVerarbeitet does
                        // not run in this case either.
                        addText("Keine Schnittstellendateien auf dem Server vorhanden.");
                        return false;
                    }
                    else if (remoteFTPFileNames.Count == 1)
                    {
                        addText("Es wurde eine Datei auf dem Server gefunden.");
                    }
                    else
                    {
                        addText(string.Format("Es wurden {0} Dateien auf dem Server gefunden.", remoteFTPFileNames.Count));
                    }

                    // Each downloaded name is combined with DVZ into the local path that insertVk
                    // opens and later moves into its archive subfolder.
                    vStrSourceFilePath = new string[remoteFTPFileNames.Count];
                    for (int i = 0; i < vStrSourceFilePath.Length; i++)
                    {
                        vStrSourceFilePath[i] = Path.Combine(strLocalPath, remoteFTPFileNames[i]);
                    }

                    // Schnittstellendateien bearbeiten.
                    bool b = insertVk(ParentForm, vStrSourceFilePath, iModus, strINIbereich);

                    // Cleanup works on DVZ, the directory the files were downloaded to and
                    // archived beneath; it also runs when insertVk failed, and b is returned
                    // unchanged.
                    if (iModus == ModusElvarelPlenty || iModus == ModusRundS_TB)
                    {
                        loescheVerarbeitet(strLocalPath, ".csv", strINIbereich);
                    }
                    else
                    {
                        loescheVerarbeitet(strLocalPath, MyFileExt, strINIbereich);
                    }
                    return b;
                }
            }
            finally
            {
                addText("Ende Import Verkäufe und Rücknahmen FTP");
            }
        }

        /// <summary>
        /// Methode fuer den Import der Verkaeufe/Ruecknahmen. 
        /// </summary>
        /// <param name="ParentForm">Parentform.</param>
        /// <param name="vStrCSVFiles">BDPDateinamen</param>
        /// <param name="iModus">Importmodus.</param>
        /// <param name="strSectionInGlobalINI">Bereich im HIS.INI.</param>
        /// <returns>True, wenn ok.</returns>
        protected static bool insertVk(Form ParentForm, string[] vStrCSVFiles, int iModus, string strSectionInGlobalINI)
        {
            // EAN_CODE is created here and closed and disposed in the finally block; insertLine
            // receives this instance and moves its record position for every line it resolves.
            TaldeVik.DBDatei EAN_CODE = null;

            // Zahler fuer die Anzahl importierter Verkaeufe.
            int iAnzVk = 0;
            // Anzahl soll Verkaeufe.
            int iAnzSollVk = 0;
            // Anzahl importierter Ruecknahmen.
            int iAnzRck = 0;
            // Anzahl Soll Ruecknahmen.
            int iAnzSollRck = 0;

            string strINIbereich;

            // insertVkFromFTP already passes a resolved section, but insertVkFromDir passes the
            // caller's value, which may be null, so the fallback is needed here as well.
            if (strSectionInGlobalINI != null && strSectionInGlobalINI.Length > 0)
            {
                strINIbereich = strSectionInGlobalINI;
            }
            else
            {
                strINIbereich = getIniSection(iModus);
            }
            try
            {
                // If the EAN table cannot be opened the method returns false before touching any
                // file; the finally block still logs 0 of 0 for both counters.
                EAN_CODE = new TaldeVik.DBDatei("EAN_CODE");
                if (EAN_CODE.isValid() == false)
                {
                    return false;
                }

                // Variable fuer die Rueckgabe nach der Verarbeitung. True bedeutet, dass das Einfuegen erfolgreich gewesen ist.
                bool bInsertOk = true;

                // The forward scans in insertLine compare CODE after each HISSkip and stop at the
                // first different code, so they expect this order to keep records with equal codes
                // next to each other.
                EAN_CODE.select("EAN_CODE");
                string strFormatPersonalNr;
                // Builds a composite format such as {0:D04} when PersonalLen is 4, so personnel
                // number 7 becomes 0007; the same variable is reused below for the other widths.
                strFormatPersonalNr = string.Format("{{0:D0{0}}}", AI_Einstellungen.PersonalLen);

                string strPersonal = string.Empty;
                try
                {
                    // Personal defaults to 0, and the catch keeps a zero-padded 0 if reading or
                    // formatting throws.
                    strPersonal = string.Format(strFormatPersonalNr, MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "Personal", 0));
                }
                catch (Exception)
                {
                    strPersonal = string.Format(strFormatPersonalNr, 0);
                }
                // Kunde is optional; when set it is padded to LenKundenNr digits, and a
                // non-numeric value leaves it empty instead of failing the import.
                string strKunde = MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "Kunde", string.Empty).Trim();
                if (strKunde.Length > 0)
                {
                    try
                    {
                        strFormatPersonalNr = string.Format("{{0:D0{0}}}", AI_Einstellungen.LenKundenNr);
                        strKunde = string.Format(strFormatPersonalNr, Convert.ToInt32(strKunde));
                    }
                    catch (Exception)
                    {
                        strKunde = string.Empty;
                    }
                }
                // VkFiliale, falls Kasse nicht vorhanden.
                string strVkFil = MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "VkFiliale", string.Empty).Trim();
                // VkFiliale is the register number insertLine uses when a row's register number is
                // shorter than the branch number length; it is padded to AI_Filiale.getLenNummer
                // digits, e.g. 5 becomes 005 with length 3, and a non-numeric value is dropped.
                if (strVkFil.Length > 0)
                {
                    try
                    {
                        strFormatPersonalNr = string.Format("{{0:D0{0}}}", MiroRo.Basisdaten.AI_Filiale.getLenNummer());
                        strVkFil = string.Format(strFormatPersonalNr, Convert.ToInt32(strVkFil));
                    }
                    catch (Exception)
                    {
                        strVkFil = string.Empty;
                    }
                }

                // Files are handled one at a time and each ends with its own move to Verarbeitet
                // or Fehler, so a failing file does not stop the following ones; only an exception
                // escaping the loop ends the whole run.
                foreach (string strCSVfile in vStrCSVFiles)
                {
                    addText(string.Format("Verarbeite Datei {0}.", strCSVfile));

                    // Variable fuer die Rueckgabe nach der Verarbeitung. True bedeutet, dass das Einfuegen erfolgreich gewesen ist.
                    bool bInsertOkverkauf = true;
                    // Elvarel-Plenty files are semicolon separated and are first grouped by bon
                    // number, so that bon discounts can be spread over the bon's positions before
                    // anything is booked.
                    if (iModus == ModusElvarelPlenty)
                    {
                        // Positions per bon number for sales and returns, plus the summed bon
                        // discount per bon number for each. SortedList keeps the bons ordered by
                        // their number as a string, and that is the order in which they are
                        // inserted later.
                        SortedList<string, List<string[]>> slVk = new SortedList<string, List<string[]>>();
                        SortedList<string, double> slCoupon = new SortedList<string, double>();
                        SortedList<string, List<string[]>> slRk = new SortedList<string, List<string[]>>();
                        SortedList<string, double> slRkCoupon = new SortedList<string, double>();

                        // TextFieldParser reads the file with the system's default ANSI code page
                        // and honours quoted fields, so a semicolon inside quotes does not split a
                        // field.
                        using (Microsoft.VisualBasic.FileIO.TextFieldParser parserKaso = new Microsoft.VisualBasic.FileIO.TextFieldParser(strCSVfile, System.Text.Encoding.Default))
                        {
                            parserKaso.HasFieldsEnclosedInQuotes = true;
                            parserKaso.SetDelimiters(";");
                            while (!parserKaso.EndOfData)
                            {
                                string[] fields = null;
                                try
                                {
                                    // A malformed line is logged and skipped; it does not mark the
                                    // file as failed.
                                    fields = parserKaso.ReadFields();
                                }
                                catch (Microsoft.VisualBasic.FileIO.MalformedLineException ex)
                                {
                                    addText(string.Format("Ausnahmefehler: Zeile hat falsches CSV - Format.\n{0}", ex.Message));
                                    continue;
                                }
                                // Only rows with V or R in column 2 and a bon number in column 11
                                // are used; every other row is ignored without a log entry.
                                if (fields[2].Trim() == "V" || fields[2].Trim() == "R")
                                {
                                    string strBonnr = fields[11].Trim();
                                    if (strBonnr.Length > 0)
                                    {
                                        // A non-empty column 5 is an article position, and a row
                                        // with empty columns 5 and 6 is a bon-level discount row;
                                        // a row with column 5 empty and column 6 set matches
                                        // neither branch and is dropped.
                                        if (fields[5].Trim().Length > 0)
                                        {
                                            // Normaler Artikel: je Stück eine Position.
                                            int iMenge = 1;
                                            try
                                            {
                                                // Column 7 is the quantity; when it is not a number
                                                // the row counts as one piece.
                                                iMenge = Convert.ToInt32(fields[7].Trim());
                                            }
                                            catch (Exception)
                                            {
                                                iMenge = 1;
                                            }
                                            // Each piece becomes its own position, so a row with
                                            // quantity 3 adds three entries for the bon, while a
                                            // quantity of 0 or less adds none.
                                            for (int iStueck = 0; iStueck < iMenge; iStueck++)
                                            {
                                                if (fields[2].Trim() == "V")
                                                {
                                                    // Verkauf.
                                                    if (slVk.ContainsKey(strBonnr))
                                                    {
                                                        // Each piece gets its own copy of the row because
                                                        // the discount spread below writes into column 8 of
                                                        // each position; with a shared array one row would
                                                        // receive several shares.
                                                        slVk[strBonnr].Add((string[])fields.Clone());
                                                    }
                                                    else
                                                    {
                                                        List<string[]> al = new List<string[]>();
                                                        al.Add((string[])fields.Clone());
                                                        slVk.Add(strBonnr, al);
                                                    }
                                                }
                                                else if (fields[2].Trim() == "R")
                                                {
                                                    // Rücknahme.
                                                    if (slRk.ContainsKey(strBonnr))
                                                    {
                                                        slRk[strBonnr].Add((string[])fields.Clone());
                                                    }
                                                    else
                                                    {
                                                        List<string[]> al = new List<string[]>();
                                                        al.Add((string[])fields.Clone());
                                                        slRk.Add(strBonnr, al);
                                                    }
                                                }
                                            }
                                        }
                                        else if (fields[6].Trim().Length == 0)
                                        {
                                            // Normaler Artikel per Hand eingegeben.

                                            try
                                            {
                                                // Discount rows carry a quantity in column 7 and a
                                                // per-unit amount in column 8, and their product is
                                                // added to the bon's total, e.g. rows of -2.50 x 2
                                                // and -1 x 1 give -6. A row that cannot be parsed is
                                                // skipped silently.
                                                int iAnzMeng = Convert.ToInt32(fields[7].Trim());
                                                double dbRabatt = Convert.ToDouble(fields[8].Trim());
                                                // A zero amount is not recorded, so a bon with only
                                                // zero discount rows gets no entry in the discount
                                                // lists.
                                                if (dbRabatt != 0.0)
                                                {
                                                    // Coupon / Rabatt zur Bonnr.

                                                    // Rabatt auf den Betrag des Bons.

                                                    if (fields[2].Trim() == "V")
                                                    {
                                                        // Verkauf.
                                                        if (slCoupon.ContainsKey(strBonnr))
                                                        {
                                                            double dbSum = slCoupon[strBonnr] + (dbRabatt * iAnzMeng);
                                                            slCoupon[strBonnr] = dbSum;
                                                        }
                                                        else
                                                        {
                                                            slCoupon.Add(strBonnr, dbRabatt * iAnzMeng);
                                                        }
                                                    }
                                                    else if (fields[2].Trim() == "R")
                                                    {
                                                        // Rücknahme.

                                                        if (slRkCoupon.ContainsKey(strBonnr))
                                                        {
                                                            double dbSum = slRkCoupon[strBonnr] + (dbRabatt * iAnzMeng);
                                                            slRkCoupon[strBonnr] = dbSum;
                                                        }
                                                        else
                                                        {
                                                            slRkCoupon.Add(strBonnr, dbRabatt * iAnzMeng);
                                                        }
                                                    }
                                                }
                                            }
                                            catch (Exception)
                                            {
                                            }
                                        }
                                    }
                                }
                            }

                            // Rabatte auf die Vk - Liste aufrechnen.
                            foreach (string strKeyBonnrVK in slCoupon.Keys)
                            {
                                // A discount for a bon that has no sale positions in this file is
                                // dropped.
                                if (slVk.ContainsKey(strKeyBonnrVK))
                                {
                                    // With a single position the whole rounded discount is added
                                    // to its amount in column 8.
                                    if (slVk[strKeyBonnrVK].Count == 1)
                                    {
                                        // Column 8 is parsed with the current culture and written
                                        // back with Convert.ToString, also in the current culture,
                                        // so the later reads of the same column stay consistent.
                                        double dbVkWert = Convert.ToDouble(slVk[strKeyBonnrVK][0][8].Trim());
                                        dbVkWert += AI_GlobalFnkt.AIRoundFrac(slCoupon[strKeyBonnrVK]);
                                        slVk[strKeyBonnrVK][0][8] = Convert.ToString(dbVkWert);
                                    }
                                    else if (slVk[strKeyBonnrVK].Count > 1)
                                    {
                                        // Wert den Bon - Rabatt.
                                        double dbAnzDelta = AI_GlobalFnkt.AIRoundFrac(slCoupon[strKeyBonnrVK]);
                                        // Wert einer Position für den Rabatt.
                                        double dbAnzMeng = AI_GlobalFnkt.AIRoundFrac(dbAnzDelta / slVk[strKeyBonnrVK].Count);
                                        // Von 0 wieder hochzaehlen, um Rundungsfehler besser zu verstehen.
                                        double dbAnzRabatt = 0.0;
                                        // Every position gets the same rounded share and the
                                        // shares are summed; e.g. if a discount of -10 over three
                                        // positions rounds to -3.33 each, the sum is -9.99.
                                        for (int i = 0; i < slVk[strKeyBonnrVK].Count; i++)
                                        {
                                            double dbVkWert = Convert.ToDouble(slVk[strKeyBonnrVK][i][8].Trim());
                                            dbVkWert += dbAnzMeng;
                                            slVk[strKeyBonnrVK][i][8] = Convert.ToString(dbVkWert);
                                            dbAnzRabatt += dbAnzMeng;
                                        }
                                        // Any difference between the rounded total and the sum of
                                        // the shares goes onto the first position, so the bon
                                        // still changes by the full rounded discount; in the
                                        // example the first position gets another -0.01, -3.34 in
                                        // all.
                                        if (dbAnzRabatt != dbAnzDelta)
                                        {
                                            // Ungleich => Rundungsdifferenz. Auf erste Position rechnen.
                                            double dbRundDiff = Convert.ToDouble(slVk[strKeyBonnrVK][0][8].Trim());
                                            double dbVkWert = dbAnzDelta - dbAnzRabatt;
                                            dbRundDiff += dbVkWert;
                                            slVk[strKeyBonnrVK][0][8] = Convert.ToString(dbRundDiff);
                                        }
                                    }
                                }
                            }

                            // Rabatte auf die Rk - Liste aufrechnen.
                            foreach (string strKeyBonnrVK in slRkCoupon.Keys)
                            {
                                // Returns get the same spread as sales, using slRkCoupon and slRk;
                                // a return discount without return positions in this file is
                                // dropped.
                                if (slRk.ContainsKey(strKeyBonnrVK))
                                {
                                    if (slRk[strKeyBonnrVK].Count == 1)
                                    {
                                        double dbVkWert = Convert.ToDouble(slRk[strKeyBonnrVK][0][8].Trim());
                                        dbVkWert += AI_GlobalFnkt.AIRoundFrac(slRkCoupon[strKeyBonnrVK]);
                                        slRk[strKeyBonnrVK][0][8] = Convert.ToString(dbVkWert);
                                    }
                                    else if (slRk[strKeyBonnrVK].Count > 1)
                                    {
                                        // Wert den Bon - Rabatt.
                                        double dbAnzDelta = AI_GlobalFnkt.AIRoundFrac(slRkCoupon[strKeyBonnrVK]);
                                        // Wert einer Position für den Rabatt.
                                        double dbAnzMeng = AI_GlobalFnkt.AIRoundFrac(dbAnzDelta / slRk[strKeyBonnrVK].Count);
                                        // Von 0 wieder hochzaehlen, um Rundungsfehler besser zu verstehen.
                                        double dbAnzRabatt = 0.0;
                                        for (int i = 0; i < slRk[strKeyBonnrVK].Count; i++)
                                        {
                                            double dbVkWert = Convert.ToDouble(slRk[strKeyBonnrVK][i][8].Trim());
                                            dbVkWert += dbAnzMeng;
                                            slRk[strKeyBonnrVK][i][8] = Convert.ToString(dbVkWert);
                                            dbAnzRabatt += dbAnzMeng;
                                        }
                                        if (dbAnzRabatt != dbAnzDelta)
                                        {
                                            // Ungleich => Rundungsdifferenz. Auf erste Position rechnen.
                                            double dbRundDiff = Convert.ToDouble(slRk[strKeyBonnrVK][0][8].Trim());
                                            double dbVkWert = dbAnzDelta - dbAnzRabatt;
                                            dbRundDiff += dbVkWert;
                                            slRk[strKeyBonnrVK][0][8] = Convert.ToString(dbRundDiff);
                                        }
                                    }
                                }
                            }

                            // One AI_KasseVerkauf instance serves every position of the file: all
                            // sales first, then all returns, each group in bon-number order.
                            using (MiroRo.BackOffice.AI_KasseVerkauf verkauf = new MiroRo.BackOffice.AI_KasseVerkauf())
                            {
                                foreach (List<string[]> slBonVK in slVk.Values)
                                {
                                    foreach (string[] fields in slBonVK)
                                    {
                                        // Rebuilds the row in the column layout insertLine
                                        // expects: 3 register, 4 branch, 5 EAN, 6 size, 7 price, 8
                                        // date as yyyyMMdd, 9 time as HHmm, 11 bon number. Column
                                        // 1, the article number, is left empty.
                                        string[] theFields = new string[12];
                                        theFields[0] = "UMS";
                                        theFields[1] = "";
                                        theFields[2] = "V";         // Verkauf.
                                        theFields[3] = fields[3];
                                        theFields[4] = fields[4];
                                        theFields[5] = fields[5];   // EAN/Artikelnummer.
                                        theFields[6] = fields[6];   // Groesse.
                                        // The adjusted amount from column 8 is rewritten in the
                                        // invariant format because insertLine parses the price
                                        // invariantly; a value written with a decimal comma would
                                        // otherwise be misread there.
                                        double iRabatt = Convert.ToDouble(fields[8].Trim());
                                        theFields[7] = Convert.ToString(iRabatt, System.Globalization.NumberFormatInfo.InvariantInfo);
                                        try
                                        {
                                            // Kommt in der Art 2017-10-25T11:32:29.181
                                            theFields[8] = fields[9].Substring(0, 4) + fields[9].Substring(5, 2) + fields[9].Substring(8, 2);
                                            // The timestamp in column 9 is expected as
                                            // yyyy-MM-ddTHH:mm:ss, so characters 0-3, 5-6 and 8-9
                                            // give yyyyMMdd, and 11-12 and 14-15 give HHmm.
                                            theFields[9] = fields[9].Substring(11, 2) + fields[9].Substring(14, 2);
                                        }
                                        catch (Exception)
                                        {
                                            // A missing or too short timestamp throws from
                                            // Substring, and the position then gets the current
                                            // local date and time.
                                            DateTime dt = DateTime.Now;
                                            theFields[8] = string.Format("{0}{1:D02}{2:D02}", dt.Year, dt.Month, dt.Day);
                                            theFields[9] = string.Format("{0:D02}{1:D02}", dt.Hour, dt.Minute);
                                        }
                                        theFields[10] = fields[10];
                                        theFields[11] = fields[11];
                                        if (insertLine(iModus, theFields, verkauf, EAN_CODE, strINIbereich, strVkFil, strPersonal, strKunde, ref iAnzVk, ref iAnzSollVk, ref iAnzRck, ref iAnzSollRck) == false)
                                        {
                                            bInsertOkverkauf = false;
                                        }
                                    }
                                }
                                foreach (List<string[]> slBonRK in slRk.Values)
                                {
                                    foreach (string[] fields in slBonRK)
                                    {
                                        // Returns use 13 columns because insertLine reads the
                                        // salesperson number of a return from column 12; the
                                        // source's column 12 is copied there.
                                        string[] theFields = new string[13];
                                        theFields[0] = "UMS";
                                        theFields[1] = "";
                                        theFields[2] = "R";         // Rücknahme
                                        theFields[3] = fields[3];
                                        theFields[4] = fields[4];
                                        theFields[5] = fields[5];   // EAN/Artikelnummer.
                                        theFields[6] = fields[6];   // Groesse.
                                        double iRabatt = Convert.ToDouble(fields[8].Trim());
                                        theFields[7] = Convert.ToString(iRabatt, System.Globalization.NumberFormatInfo.InvariantInfo);
                                        try
                                        {
                                            // Kommt in der Art 2017-10-25T11:32:29.181
                                            theFields[8] = fields[9].Substring(0, 4) + fields[9].Substring(5, 2) + fields[9].Substring(8, 2);
                                            theFields[9] = fields[9].Substring(11, 2) + fields[9].Substring(14, 2);
                                        }
                                        catch (Exception)
                                        {
                                            DateTime dt = DateTime.Now;
                                            theFields[8] = string.Format("{0}{1:D02}{2:D02}", dt.Year, dt.Month, dt.Day);
                                            theFields[9] = string.Format("{0:D02}{1:D02}", dt.Hour, dt.Minute);
                                        }
                                        theFields[10] = fields[10];
                                        theFields[11] = fields[11];
                                        theFields[12] = fields[12];
                                        if (insertLine(iModus, theFields, verkauf, EAN_CODE, strINIbereich, strVkFil, strPersonal, strKunde, ref iAnzVk, ref iAnzSollVk, ref iAnzRck, ref iAnzSollRck) == false)
                                        {
                                            bInsertOkverkauf = false;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else if (iModus == ModusRundS_TB)
                    {
                        // ModusRundS_TB files are semicolon separated; one AI_KasseVerkauf
                        // instance is created per file and shared by all of its positions.
                        using (MiroRo.BackOffice.AI_KasseVerkauf verkauf = new MiroRo.BackOffice.AI_KasseVerkauf())
                        {
                            using (Microsoft.VisualBasic.FileIO.TextFieldParser parserKaso = new Microsoft.VisualBasic.FileIO.TextFieldParser(strCSVfile, System.Text.Encoding.Default))
                            {
                                parserKaso.HasFieldsEnclosedInQuotes = true;
                                parserKaso.SetDelimiters(";");
                                while (!parserKaso.EndOfData)
                                {
                                    string[] fields = null;
                                    try
                                    {
                                        fields = parserKaso.ReadFields();
                                    }
                                    catch (Microsoft.VisualBasic.FileIO.MalformedLineException ex)
                                    {
                                        addText(string.Format("Ausnahmefehler: Zeile hat falsches CSV - Format.\n{0}", ex.Message));
                                        continue;
                                    }
                                    // Rows with fewer than 20 columns are skipped without a log
                                    // entry.
                                    if (fields.Length < 20)
                                    {
                                        continue;
                                    }
                                    // Column 10 holds the row type, compared after trimming and
                                    // upper-casing; only SHIP rows are imported as sales and
                                    // RETURN rows as returns.
                                    string sType = fields[10].Trim().ToUpper();
                                    if (sType == "SHIP" || sType == "RETURN")
                                    {
                                        string sBranch = string.Empty;
                                        string sChannel = fields[2].Trim();
                                        if (sChannel.Length > 0)
                                        {
                                            // The channel in column 2 is mapped to a register
                                            // number through the section key Channel_ plus the
                                            // channel, e.g. Channel_ABC; an empty or unmapped
                                            // channel leaves the register empty.
                                            sBranch = MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "Channel_" + sChannel, string.Empty).Trim();
                                        }
                                        int iQuan = 1;
                                        try
                                        {
                                            // Column 11 is the quantity; an unreadable quantity
                                            // skips the whole row, unlike ModusElvarelPlenty,
                                            // where it counts as one piece.
                                            iQuan = Convert.ToInt32(fields[11].Trim());
                                        }
                                        catch (Exception)
                                        {
                                            continue;
                                        }
                                        // One position per piece; a quantity of 0 or less adds
                                        // nothing.
                                        for (int i = 0; i < iQuan; i++)
                                        {
                                            string[] theFields = new string[13];
                                            theFields[0] = "UMS";
                                            theFields[1] = string.Empty;
                                            theFields[2] = sType == "SHIP" ? "V" : "R";
                                            if (sBranch != string.Empty)
                                            {
                                                // An empty register number is shorter than the
                                                // branch number length, so insertLine replaces it
                                                // with the VkFiliale value.
                                                theFields[3] = sBranch;
                                            }
                                            else
                                            {
                                                theFields[3] = string.Empty;
                                            }
                                            theFields[4] = string.Empty;
                                            // Column 16 is used as the EAN and column 19 as the
                                            // price, which insertLine parses in the invariant
                                            // format; column 6, the size, stays empty.
                                            theFields[5] = fields[16].Trim();
                                            theFields[6] = string.Empty;
                                            theFields[7] = fields[19].Trim();
                                            if (sType == "SHIP")
                                            {
                                                try
                                                {
                                                    // Shipments take their date from column 30 in
                                                    // yyyy-MM-dd form; a row with fewer than 31 columns
                                                    // or a short value throws inside the try and falls
                                                    // back to today.
                                                    theFields[8] = fields[30].Substring(0, 4) + fields[30].Substring(5, 2) + fields[30].Substring(8, 2);
                                                }
                                                catch (Exception)
                                                {
                                                    DateTime dt = DateTime.Now;
                                                    theFields[8] = string.Format("{0}{1:D02}{2:D02}", dt.Year, dt.Month, dt.Day);
                                                }
                                            }
                                            else
                                            {
                                                // Returns from this source are always dated today.
                                                DateTime dt = DateTime.Now;
                                                theFields[8] = string.Format("{0}{1:D02}{2:D02}", dt.Year, dt.Month, dt.Day);
                                            }
                                            // The time is fixed to 0000, which insertLine turns
                                            // into midnight of the chosen day.
                                            theFields[9] = "0000";
                                            if (sType == "SHIP")
                                            {
                                                // For a shipment column 9 goes to column 10, where
                                                // insertLine reads the bon ID of a sale in standard
                                                // mode; column 11 stays null and is not read for
                                                // sales in that mode.
                                                theFields[10] = fields[9];
                                            }
                                            else
                                            {
                                                // For a return columns 10 and 11 are empty, so the
                                                // bon ID and iAnzManu both end at 0 in insertLine,
                                                // and source column 9 goes to column 12, where
                                                // returns read the salesperson number.
                                                theFields[10] = string.Empty;
                                                theFields[11] = string.Empty;
                                                theFields[12] = fields[9];
                                            }
                                            // Passing ModusStandard gives these rows the standard
                                            // rules in insertLine: optional bon ID, no stored
                                            // external ID and the search method from ValidIdentNr.
                                            // All INI lookups still use the ModusRundS_TB section.
                                            if (insertLine(ModusStandard, theFields, verkauf, EAN_CODE, strINIbereich, strVkFil, strPersonal, strKunde, ref iAnzVk, ref iAnzSollVk, ref iAnzRck, ref iAnzSollRck) == false)
                                            {
                                                bInsertOkverkauf = false;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        using (Microsoft.VisualBasic.FileIO.TextFieldParser parserKaso = new Microsoft.VisualBasic.FileIO.TextFieldParser(strCSVfile, System.Text.Encoding.Default))
                        {
                            parserKaso.HasFieldsEnclosedInQuotes = true;
                            parserKaso.SetDelimiters(",");
                            // Rows are passed to insertLine unchanged, so these files must already
                            // be in its layout: 1 article number, 2 V or R, 3 register, 4 branch,
                            // 5 EAN, 6 size, 7 price, 8 yyyyMMdd, 9 HHmm, then the bon ID in
                            // column 10 or 11 depending on mode and type.
                            using (MiroRo.BackOffice.AI_KasseVerkauf verkauf = new MiroRo.BackOffice.AI_KasseVerkauf())
                            {
                                while (!parserKaso.EndOfData)
                                {
                                    string[] fields = null;
                                    try
                                    {
                                        fields = parserKaso.ReadFields();
                                    }
                                    catch (Microsoft.VisualBasic.FileIO.MalformedLineException ex)
                                    {
                                        addText(string.Format("Ausnahmefehler: Zeile hat falsches CSV - Format.\n{0}", ex.Message));
                                        continue;
                                    }
                                    // The other modes are comma separated and are passed on as
                                    // they are. Rows with too few columns are skipped without a
                                    // log entry: fewer than 10 in DALTETEC-Plenty and standard mode,
                                    // fewer than 12 otherwise.
                                    if (iModus == ModusDALTETECPlenty || iModus == ModusStandard)
                                    {
                                        if (fields.Length < 10)
                                        {
                                            continue;
                                        }
                                    }
                                    else
                                    {
                                        if (fields.Length < 12)
                                        {
                                            continue;
                                        }
                                    }
                                    // A rejected line only flags the file; the following lines are
                                    // still inserted, so a file that ends up in Fehler can already
                                    // have inserted part of its positions.
                                    if (insertLine(iModus, fields, verkauf, EAN_CODE, strINIbereich, strVkFil, strPersonal, strKunde, ref iAnzVk, ref iAnzSollVk, ref iAnzRck, ref iAnzSollRck) == false)
                                    {
                                        bInsertOkverkauf = false;
                                    }
                                }
                            }
                        }
                    }

                    // Datei verschieben.
                    string strDirTemp = string.Empty;
                    // The file's outcome decides its archive folder, e.g.
                    // Verarbeitet\Verarbeitet_yyyyMMdd_HHmmss below the file's directory, and
                    // which mail may be sent; a failed file also makes the method return false.
                    if (bInsertOkverkauf)
                    {
                        strDirTemp = Path.Combine("Verarbeitet", string.Format("Verarbeitet_{0:yyyy}{0:MM}{0:dd}_{0:HH}{0:mm}{0:ss}", System.DateTime.Now));

                        // A mail is sent only when MailSuccess, or MailError in the other branch,
                        // is 1, once per file; any exception from sending is swallowed, so it
                        // cannot change the file's outcome.
                        if (MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "MailSuccess", 0) == 1)
                        {
                            // Mail versenden.
                            try
                            {
                                sendMail(strINIbereich, false);
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                    else
                    {
                        bInsertOk = false;
                        strDirTemp = Path.Combine("Fehler", string.Format("Fehler_{0:yyyy}{0:MM}{0:dd}_{0:HH}{0:mm}{0:ss}", System.DateTime.Now));

                        if (MiroRo.MiroRoNET.GetIniGlobal(strINIbereich, "MailError", 0) == 1)
                        {
                            // Mail versenden.
                            try
                            {
                                sendMail(strINIbereich, true);
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                    // The archive folder lies beneath the file's own directory, which is DVZ for
                    // FTP imports and the scanned directory otherwise; loescheVerarbeitet later
                    // purges these same folders.
                    string strDirBack = Path.Combine(Path.GetDirectoryName(strCSVfile), strDirTemp);
                    if (Directory.Exists(strDirBack) == false)
                    {
                        Directory.CreateDirectory(strDirBack);
                    }
                    string strFileBack = Path.Combine(strDirBack, Path.GetFileName(strCSVfile));
                    try
                    {
                        // If the target already exists File.Move throws an IOException, and the
                        // existing copy is deleted before the move is repeated. Other exception
                        // types are swallowed and leave the file where it was, and if the repeated
                        // move throws, the outer catch ends the run.
                        File.Move(strCSVfile, strFileBack);
                    }
                    catch (Exception ex)
                    {
                        if (ex is IOException)
                        {
                            File.Delete(strFileBack);
                            File.Move(strCSVfile, strFileBack);
                        }
                    }
                }
                // True only if every file had all of its lines accepted.
                return bInsertOk;
            }
            catch (Exception ex)
            {
                // An exception from any file ends the whole run with false; the current file is
                // not moved and later files are not processed.
                addText("Ausnahmefehler beim Verarbeiten der Verkäufe/Rücknahmen.");
                addText(ex.Message);
                return false;
            }
            finally
            {
                // Runs on every exit, including the early return for an invalid table: the table
                // is closed only if it is valid and disposed whenever it was created.
                if (EAN_CODE != null)
                {
                    if (EAN_CODE.isValid())
                    {
                        EAN_CODE.close();
                    }
                    EAN_CODE.Dispose();
                }
                // The totals count only lines that reached insertVerkauf or insertRuecknahme;
                // lines that insertLine rejected earlier appear in neither number.
                addText(string.Format("Es wurden {0} von {1} Verkäufe importiert.", iAnzVk, iAnzSollVk));
                addText(string.Format("Es wurden {0} von {1} Rücknahmen importiert.", iAnzRck, iAnzSollRck));
            }
        }

        /// <summary>
        /// Ausgabe-Text.
        /// </summary>
        /// <param name="str">Text.</param>
        private static void addText(string str)
        {
            // Blank or whitespace-only texts are not written, all others go to the protocol with a
            // fixed prefix; str must not be null.
            if (str.Trim().Length > 0)
            {
                TaldeVik.DBCode.Write_Prot("Import ORC: Verkäufe/Rücknahmen: " + str);
            }
        }

        /// <summary>
        /// Einfuegen der Verkaeufe/Ruecknahmen einer Datei.
        /// </summary>
        /// <param name="ParentForm">Parentform.</param>
        /// <param name="vStrCSVFiles">Dateiname.</param>
        /// <param name="fs">Streamwriter fuer das Schreiben in eine Textdatei.</param>
        /// <returns>True, wenn ok.</returns>
        public static bool insertVkReparatur(Form ParentForm, string[] vStrCSVFiles, StreamWriter fs)
        {
            // Checks files in the standard comma layout line by line: EAN against article number,
            // bon ID, register and price. Problems are logged, lines with a bad price are copied
            // to fs, and each file is moved to Verarbeitet or Fehler as in insertVk.
            TaldeVik.DBDatei EAN_CODE = null;

            // Zahler fuer die Anzahl importierter Verkaeufe.
            int iAnzVk = 0;
            // Anzahl soll Verkaeufe.
            int iAnzSollVk = 0;
            // Anzahl importierter Ruecknahmen.
            int iAnzRck = 0;
            // Anzahl Soll Ruecknahmen.
            int iAnzSollRck = 0;

            try
            {
                // If the EAN table cannot be opened, false is returned before any file is read or
                // moved.
                EAN_CODE = new TaldeVik.DBDatei("EAN_CODE");
                if (EAN_CODE.isValid() == false)
                {
                    return false;
                }

                // Variable fuer die Rueckgabe nach der Verarbeitung. True bedeutet, dass das Einfuegen erfolgreich gewesen ist.
                bool bInsertOk = true;

                EAN_CODE.select("EAN_CODE");
                string strFormatPersonalNr;
                strFormatPersonalNr = string.Format("{{0:D0{0}}}", AI_Einstellungen.PersonalLen);

                string strPersonal = string.Empty;
                try
                {
                    strPersonal = string.Format(strFormatPersonalNr, MiroRo.MiroRoNET.GetIniGlobal(GlobalIniSection, "Personal", 0));
                }
                catch (Exception)
                {
                    strPersonal = string.Format(strFormatPersonalNr, 0);
                }
                string strKunde = MiroRo.MiroRoNET.GetIniGlobal(GlobalIniSection, "Kunde", string.Empty).Trim();
                if (strKunde.Length > 0)
                {
                    try
                    {
                        strFormatPersonalNr = string.Format("{{0:D0{0}}}", AI_Einstellungen.LenKundenNr);
                        strKunde = string.Format(strFormatPersonalNr, Convert.ToInt32(strKunde));
                    }
                    catch (Exception)
                    {
                        strKunde = string.Empty;
                    }
                }

                foreach (string strCSVfile in vStrCSVFiles)
                {
                    // Variable fuer die Rueckgabe nach der Verarbeitung. True bedeutet, dass das Einfuegen erfolgreich gewesen ist.
                    bool bInsertOkverkauf = true;

                    // Unlike insertVk, lines are read with StreamReader's default encoding and
                    // split on every comma without quote handling, so a quoted field that contains
                    // a comma shifts the columns.
                    using (System.IO.StreamReader reader = new System.IO.StreamReader(strCSVfile))
                    {
                        addText(string.Format("Verarbeite Datei {0}.", strCSVfile));
                        using (MiroRo.BackOffice.AI_KasseVerkauf verkauf = new MiroRo.BackOffice.AI_KasseVerkauf())
                        {
                            string strLine;
                            while ((strLine = reader.ReadLine()) != null)
                            {
                                // Lines with fewer than 12 fields are ignored silently.
                                string[] fields = strLine.Split(',');
                                if (fields.Length >= 12)
                                {
                                    string strArtNr = fields[1].Trim();

                                    // Quotes are replaced by spaces and trimmed off, since the
                                    // plain split leaves them in the field; e.g. "123" in quotes
                                    // becomes 123.
                                    string str = fields[5].Replace('"', ' ').Trim();
                                    bool barfound = false;
                                    // Same scan as search method 1 in insertLine: the hit counts
                                    // only if its IARTNR equals column 1, otherwise following
                                    // records with the same CODE are checked until a match or a
                                    // different code.
                                    if (EAN_CODE.HISHartSeek(str) == TaldeVik.DBDatei.SUCCESS)
                                    {
                                        if (strArtNr == EAN_CODE.GetTrim("IARTNR"))
                                        {
                                            barfound = true;
                                        }
                                        else
                                        {
                                            EAN_CODE.HISSkip();
                                            while (!EAN_CODE.eof() && (str == EAN_CODE.GetTrim("CODE") && barfound == false))
                                            {
                                                if (strArtNr == EAN_CODE.GetTrim("IARTNR"))
                                                {
                                                    barfound = true;
                                                }
                                                EAN_CODE.HISSkip();
                                            }
                                        }
                                    }
                                    // A missing EAN is only logged; unlike the checks below it
                                    // does not mark the file as failed.
                                    if (barfound == false)
                                    {
                                        addText(string.Format("EAN {0} wurde nicht gefunden.", str));
                                    }

                                    int iBonID = 0;
                                    try
                                    {
                                        // An unreadable bon ID in column 11 marks the file as
                                        // failed and skips the remaining checks for this line.
                                        iBonID = Convert.ToInt32(fields[11].Trim());
                                    }
                                    catch (Exception)
                                    {
                                        bInsertOkverkauf = false;
                                        addText(string.Format("ID falsch formatiert. EAN {0}.", str));
                                        continue;
                                    }

                                    string strKassenNr = fields[3].Trim();

                                    // A register that does not exist marks the file as failed, but
                                    // the price is still checked; there is no VkFiliale fallback
                                    // here.
                                    MiroRo.Basisdaten.AI_Kasse kasse = MiroRo.Basisdaten.AI_Kasse.getObject(strKassenNr);
                                    if (kasse.istGueltig() == false)
                                    {
                                        bInsertOkverkauf = false;
                                        addText(string.Format("Kasse nicht vorhanden. EAN {0}.", str));
                                    }

                                    int iPos = EAN_CODE.GetInt("GROESSE");
                                    double dPrice = 0;
                                    try
                                    {
                                        // The price in column 7 must parse in the invariant
                                        // format.
                                        dPrice = Convert.ToDouble(fields[7].Trim(), System.Globalization.NumberFormatInfo.InvariantInfo);
                                    }
                                    catch (Exception)
                                    {
                                        bInsertOkverkauf = false;
                                        addText(string.Format("Keine Preisdaten vorhanden. EAN {0}.", str));
                                        // Only lines with a bad price are copied to fs, unchanged;
                                        // fs is used only in this case, so it must be an open
                                        // writer whenever such a line can occur.
                                        fs.WriteLine(strLine);	// Fehlerdatei schreiben.
                                    }
                                }
                            }
                        }
                    }

                    // Datei verschieben.
                    string strDirTemp = string.Empty;
                    if (bInsertOkverkauf)
                    {
                        strDirTemp = Path.Combine("Verarbeitet", string.Format("Verarbeitet_{0:yyyy}{0:MM}{0:dd}_{0:HH}{0:mm}{0:ss}", System.DateTime.Now));
                    }
                    else
                    {
                        bInsertOk = false;
                        strDirTemp = Path.Combine("Fehler", string.Format("Fehler_{0:yyyy}{0:MM}{0:dd}_{0:HH}{0:mm}{0:ss}", System.DateTime.Now));
                    }
                    // Archiving works as in insertVk, including the delete-and-retry when the
                    // target file exists, but no mail is sent.
                    string strDirBack = Path.Combine(Path.GetDirectoryName(strCSVfile), strDirTemp);
                    if (Directory.Exists(strDirBack) == false)
                    {
                        Directory.CreateDirectory(strDirBack);
                    }
                    string strFileBack = Path.Combine(strDirBack, Path.GetFileName(strCSVfile));
                    try
                    {
                        System.IO.File.Move(strCSVfile, strFileBack);
                    }
                    catch (Exception ex)
                    {
                        if (ex is System.IO.IOException)
                        {
                            System.IO.File.Delete(strFileBack);
                            System.IO.File.Move(strCSVfile, strFileBack);
                        }
                    }
                }
                return bInsertOk;
            }
            catch (Exception ex)
            {
                addText("Ausnahmefehler beim Verarbeiten der Verkäufe/Rücknahmen.");
                addText(ex.Message);
                return false;
            }
            finally
            {
                if (EAN_CODE != null)
                {
                    if (EAN_CODE.isValid())
                    {
                        EAN_CODE.close();
                    }
                    EAN_CODE.Dispose();
                }
                addText(string.Format("Es wurden {0} von {1} Verkäufe importiert.", iAnzVk, iAnzSollVk));
                addText(string.Format("Es wurden {0} von {1} Rücknahmen importiert.", iAnzRck, iAnzSollRck));
            }
        }

        /// <summary>
        /// Inserts one position given in the common column layout and returns false when the line
        /// is rejected or the insert reports an error; a log entry precedes every false return. It
        /// resolves article and size, checks and trims the bon ID, and determines register, branch,
        /// price, time and currency. It then calls insertVerkauf or insertRuecknahme and updates
        /// the ref counters, and the EAN lookup leaves EAN_CODE on the record whose size is read
        /// later.
        /// </summary>
        private static bool insertLine(int iModus, string[] vStr, MiroRo.BackOffice.AI_KasseVerkauf verkauf, TaldeVik.DBDatei EAN_CODE, string section, string strVkFil, string strPersonal, string strKunde, ref int iAnzVk, ref int iAnzSollVk, ref int iAnzRck, ref int iAnzSollRck)
        {
            // Artikelkennzeichen soll genutzt werden.
            bool bValidIdentNr = iModus == ModusDALTETECPlenty && MiroRo.MiroRoNET.GetIniGlobal(section, "ValidIdentNr", 0) == 2;

            // Column 1 is the article number from the file; the lookups below can replace it with
            // the internal number from IARTNR or getIArtNr.
            string strArtNr = vStr[1].Trim();
            string strEAN = vStr[5].Trim();

            // barfound decides later whether the insert receives article number and size or only
            // the raw EAN text.
            bool barfound = false;
			// iPos is only filled by the ValidIdentNr lookup; the EAN paths take the size from the
			// EAN record instead.
			int iPos = 0;

			// ValidIdentNr == 2 for DALTETEC-Plenty looks the article up by article number and size
			// text instead of by EAN; the EAN table is not searched then.
			if (bValidIdentNr)
			{
				using (MiroRo.Artikel.AI_Artikel artikel = new MiroRo.Artikel.AI_Artikel())
				{
                    string str = TaldeVik.DBCode.fabtrim(strArtNr);
                    if (artikel.loadWithArtikel_Nr(str))
					{
						strArtNr = artikel.getIArtNr().Trim();
						// getGroePos turns the size text from column 6 into a size position; a
						// position of 0 or less counts as not found, even though the article was
						// loaded.
						int iGroePos = artikel.getGroePos(vStr[6].Trim(), false, true);
						if (iGroePos > 0)
						{
                            barfound = true;
                            iPos = iGroePos;
                        }
                    }
                }
            }
            else if (EAN_CODE.HISHartSeek(strEAN) == TaldeVik.DBDatei.SUCCESS)
            {
                int iSucheMethode = 0;
                // Search methods: 0 accepts the first EAN record; 1 requires an EAN record whose
                // IARTNR equals column 1; 2 first converts column 1 to the internal number and
                // then requires the same match. ModusMaster24 and ModusRieker24 always use 1, and
                // the other modes read ValidIdentNr.
                if (iModus == ModusMaster24 || iModus == ModusRieker24)
                {
                    iSucheMethode = 1;
                }
                else
                {
                    iSucheMethode = MiroRo.MiroRoNET.GetIniGlobal(section, "ValidIdentNr", 0);
                    // Artikelkennzeichen.
                    if (iSucheMethode == 1 && iModus == ModusDALTETECPlenty)
                    {
                        // For ModusDALTETECPlenty ValidIdentNr 1 means method 2, while
                        // ValidIdentNr 2 never gets here because it took the branch above; a value
                        // above 2 matches no branch and leaves the line unresolved.
                        iSucheMethode = 2;
                    }
                }
                if (iSucheMethode == 0)
				{
					// Method 0 trusts the EAN alone and takes the article number of the first
					// record found, whatever column 1 contains.
					strArtNr = EAN_CODE.GetTrim("IARTNR");
					barfound = true;
				}
				else if (iSucheMethode == 1)
                {
                    if (strArtNr == EAN_CODE.GetTrim("IARTNR"))
                    {
                        barfound = true;
                    }
                    else
                    {
                        // Steps through the following records while CODE still equals the EAN,
                        // looking for one whose IARTNR is the file's article number; e.g. an EAN
                        // listed for two articles is matched to the second one when column 1 names
                        // it.
                        EAN_CODE.HISSkip();
                        while (!EAN_CODE.eof() && (strEAN == EAN_CODE.GetTrim("CODE") && barfound == false))
                        {
                            if (strArtNr == EAN_CODE.GetTrim("IARTNR"))
                            {
                                barfound = true;
                                // break keeps the cursor on the matching record, because GROESSE
                                // is read from the current EAN record further down; another
                                // HISSkip would move to the wrong record.
                                break;
                            }
                            EAN_CODE.HISSkip();
                        }
                    }
                }
                else if (iSucheMethode == 2)
				{
                    using (MiroRo.Artikel.AI_Artikel artikel = new MiroRo.Artikel.AI_Artikel())
                    {
                        string str = TaldeVik.DBCode.fabtrim(strArtNr);
                        if (artikel.loadWithArtikel_Nr(str))
						{
							// The file's article number is converted to the internal one before
							// the comparison; if loadWithArtikel_Nr fails, the line stays
							// unresolved.
							strArtNr = artikel.getIArtNr().Trim();
                            if (strArtNr == EAN_CODE.GetTrim("IARTNR"))
                            {
                                barfound = true;
                            }
                            else
                            {
                                EAN_CODE.HISSkip();
                                while (!EAN_CODE.eof() && (strEAN == EAN_CODE.GetTrim("CODE") && barfound == false))
                                {
                                    if (strArtNr == EAN_CODE.GetTrim("IARTNR"))
                                    {
                                        barfound = true;
                                        break;
                                    }
                                    EAN_CODE.HISSkip();
                                }
                            }
                        }
					}
				}
            }

            if (barfound == false)
            {
                // The message names article and size when the ValidIdentNr lookup was used and the
                // EAN otherwise. An unresolved article does not reject the line: it is still
                // inserted with the EAN text instead of article and size.
                if (iModus == ModusDALTETECPlenty && MiroRo.MiroRoNET.GetIniGlobal(section, "ValidIdentNr", 0) == 2)
                {
                    addText(string.Format("Artikel {0} in Größe {1} wurde nicht gefunden.", vStr[1].Trim(), vStr[6].Trim()));
                }
                else
                {
                    addText(string.Format("EAN {0} wurde nicht gefunden.", strEAN));
                }
            }

            // Only R in column 2 makes a return; any other value, V included, is inserted as a
            // sale.
            bool bRueckgabe = vStr[2].Trim() == "R";

            int iBonID = 0;
            // In these two modes the bon ID is optional and sits in column 11 for returns and 10
            // for sales. A bad value only aborts the line for DALTETEC-Plenty; for the standard mode
            // the ID stays 0.
            if (iModus == ModusDALTETECPlenty || iModus == ModusStandard)
            {
                if (bRueckgabe)
                {
                    if (vStr.Length > 11)
                    {
                        try
                        {
                            iBonID = Convert.ToInt32(vStr[11].Trim());
                        }
                        catch (Exception)
                        {
                            if (iModus == ModusDALTETECPlenty)
                            {
                                addText(string.Format("ID falsch formatiert. EAN {0}.", strEAN));
                                return false;
                            }
                        }
                    }
                }
                else
                {
                    if (vStr.Length > 10)
                    {
                        try
                        {
                            iBonID = Convert.ToInt32(vStr[10].Trim());
                        }
                        catch (Exception)
                        {
                            if (iModus == ModusDALTETECPlenty)
                            {
                                addText(string.Format("ID falsch formatiert. EAN {0}.", strEAN));
                                return false;
                            }
                        }
                    }
                }
            }
            else
            {
                // In all other modes the bon ID in column 11 is required for sales and returns
                // alike, and an unreadable value rejects the line.
                try
                {
                    iBonID = Convert.ToInt32(vStr[11].Trim());
                }
                catch (Exception)
                {
                    addText(string.Format("ID falsch formatiert. EAN {0}.", strEAN));
                    return false;
                }
            }

            // Bonnummer in Abhaengigkeit der Laenge des Feldes.
            string strID = iBonID.ToString();
            // The bon ID is cut to the width of VERKFEHL.NUMMER by keeping its last digits, e.g.
            // with width 6 the ID 12345678 becomes 345678.
            int iLenVkFehl = TaldeVik.DBCode.DBGetFeldLen("VERKFEHL", "NUMMER");
            if (iLenVkFehl < strID.Length)
            {
                // Ist die ZEILENNR zu groß muss Sie auf die Anzahl Stellen angepasst werden
                iBonID = Convert.ToInt32(strID.Substring(strID.Length - iLenVkFehl));
            }

            string strKassenNr = vStr[3].Trim();
            // Column 3 is the register number; a value shorter than the branch number length, an
            // empty one included, is replaced by VkFiliale, e.g. with length 3 the value 7 is
            // replaced while 007 is kept.
            if (strKassenNr.Length < MiroRo.Basisdaten.AI_Filiale.getLenNummer())
            {
                strKassenNr = strVkFil;
            }
            // The register must exist or the line is rejected; this also happens when VkFiliale is
            // empty and column 3 was too short.
            MiroRo.Basisdaten.AI_Kasse kasse = MiroRo.Basisdaten.AI_Kasse.getObject(strKassenNr);
            if (kasse.istGueltig() == false)
            {
                addText(string.Format("Kasse nicht vorhanden. EAN {0}.", strEAN));
                return false;
            }

            string strBranch = vStr[4].Trim();
            // Alrovan Marktplatz sends the branch as an ILN and it is translated to the branch
            // number; an unknown ILN rejects the line.
            if (iModus == ModusAlrovanMarkplatz)
            {
                MiroRo.Basisdaten.AI_Filiale filiale = new MiroRo.Basisdaten.AI_Filiale();
                if (filiale.loadWithILN(strBranch) == false)
                {
                    addText(string.Format("Filiale nicht vorhanden. ILN {0}.", strBranch));
                    return false;
                }
                // From here on the branch number instead of the ILN is passed to the insert and to
                // label printing.
                strBranch = filiale.getNummer();
            }

            // The size position comes from the ValidIdentNr lookup or from GROESSE of the EAN
            // record the cursor stands on; it is only passed on when barfound is true.
            int iPosIdent = bValidIdentNr ? iPos : EAN_CODE.GetInt("GROESSE");
            double dPrice = 0;
            try
            {
                // The price must be written in the invariant format with a decimal point, e.g.
                // 49.95; an unreadable price rejects the line.
                dPrice = Convert.ToDouble(vStr[7].Trim(), System.Globalization.NumberFormatInfo.InvariantInfo);
            }
            catch (Exception)
            {
                addText(string.Format("Keine Preisdaten vorhanden. EAN {0}.", strEAN));
                return false;
            }

            DateTime dt;
            try
            {
                // Column 8 must be yyyyMMdd and column 9 HHmm, e.g. 1430 gives 14:30 with seconds
                // 0; a short or invalid value rejects the line.
                dt = new DateTime(Convert.ToInt32(vStr[8].Substring(0, 4)), Convert.ToInt32(vStr[8].Substring(4, 2)), Convert.ToInt32(vStr[8].Substring(6, 2)), Convert.ToInt32(vStr[9].Substring(0, 2)), Convert.ToInt32(vStr[9].Substring(2, 2)), 0);
            }
            catch (Exception)
            {
                addText(string.Format("Datum oder Uhrzeit falsch. EAN {0}.", strEAN));
                return false;
            }

            string strWaehrung = "EUR";
            // EUR is used unless the register number also loads a valid AI_Filiale, in which case
            // its getMandWaehrung value is taken.
            MiroRo.Basisdaten.AI_Filiale filialeKasse = MiroRo.Basisdaten.AI_Filiale.getObject(strKassenNr);
            if (filialeKasse.istGueltig())
            {
                strWaehrung = filialeKasse.getMandWaehrung();
            }

            string strSalesperson = string.Empty;

            int iRetVal = 0;
            if (bRueckgabe)
            {
                int iSalesperson = 0;
                // For returns column 12 carries a salesperson number, cut to the width of
                // VERKFEHL.V_NUMMER in the same way as the bon ID; a missing or unreadable value
                // gives 0, and a value above 0 sets the flag argument after it to 1.
                if (vStr.Length > 12)
                {
                    try
                    {
                        iSalesperson = Convert.ToInt32(vStr[12].Trim());
                        string strIDNR = iSalesperson.ToString();
                        int iLenVkFehlsales = TaldeVik.DBCode.DBGetFeldLen("VERKFEHL", "V_NUMMER");
                        if (iLenVkFehlsales < strIDNR.Length)
                        {
                            // Ist die ID zu groß muss Sie auf die Anzahl Stellen angepasst werden
                            iSalesperson = Convert.ToInt32(strIDNR.Substring(strIDNR.Length - iLenVkFehlsales));
                        }
                    }
                    catch (Exception)
                    {
                        iSalesperson = 0;
                    }
                }
                int iAnzManu = 0;
                // The value handed over as iAnzManu is read from column 10 in DALTETEC-Plenty and
                // standard mode, otherwise from column 13; missing or unreadable gives 0.
                if (iModus == ModusDALTETECPlenty || iModus == ModusStandard)
                {
                    if (vStr.Length > 10)
                    {
                        try
                        {
                            iAnzManu = Convert.ToInt32(vStr[10].Trim());
                        }
                        catch (Exception)
                        {
                            iAnzManu = 0;
                        }
                    }
                }
                else
                {
                    if (vStr.Length > 13)
                    {
                        try
                        {
                            iAnzManu = Convert.ToInt32(vStr[13].Trim());
                        }
                        catch (Exception)
                        {
                            iAnzManu = 0;
                        }
                    }
                }

                // The target count rises before the insert, so it includes failed inserts, while
                // iAnzRck only counts inserts that returned 0.
                iAnzSollRck++;
                // Without a resolved article the article number is empty, the size 0 and the raw
                // EAN is passed instead; the register number fills four argument positions.
                iRetVal = verkauf.insertRuecknahme(ref strSalesperson, barfound ? strArtNr : string.Empty, barfound ? iPosIdent : 0, barfound ? string.Empty : strEAN, strKassenNr, iBonID, 1, strKassenNr, strBranch, string.Empty, dt, dPrice, strWaehrung, strPersonal, strKunde, strKassenNr, iSalesperson, iSalesperson > 0 ? 1 : 0, strKassenNr, iAnzManu);
                if (iRetVal == 0)
                {
                    // ModusDALTETECPlenty and ModusStandard rows skip this step; all other modes
                    // store column 11 on the register as its last external return ID.
                    switch (iModus)  // ID nur Abspeichern, wenn kein USt.-Klärungsfall (sonst ID doppelt).
                    {
                        case ModusDALTETECPlenty:
                        case ModusStandard:
                            break;
                        default:
                            kasse.setLetzteExterneIDRuecknahme(vStr[11].Trim());
                            break;
                    }

                    iAnzRck++;
                    // Labels are created only for resolved returns and only when EtiDruck is 1;
                    // any error from label creation is swallowed and does not change the result.
                    if (barfound && MiroRo.MiroRoNET.GetIniGlobal(section, "EtiDruck", 0) == 1)
                    {
                        try
                        {
                            using (MiroRo.Basisdaten.AI_Etiketten etiketten = new MiroRo.Basisdaten.AI_Etiketten())
                            {
                                System.Collections.ArrayList vIanz = new System.Collections.ArrayList();
                                // Builds one count per size up to MaxGroesse with a 1 at index
                                // iPosIdent - 1, e.g. size position 3 gives 0, 0, 1, 0 and zeros
                                // after that.
                                for (int i = 0, iMax = AI_Einstellungen.MaxGroesse; i < iMax; i++)
                                {
                                    if (i == iPosIdent - 1)
                                    {
                                        vIanz.Add(1);
                                    }
                                    else
                                    {
                                        vIanz.Add(0);
                                    }
                                }
                                // The branch from column 4 is passed, or the register number when
                                // the branch is empty.
                                etiketten.ErzeugeEtiketten(strArtNr, strBranch.Length > 0 ? strBranch : strKassenNr, vIanz, Convert.ToSByte('N'), true);
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            else
            {
                // Sales are counted the same way: iAnzSollVk for every attempt, iAnzVk only for a
                // return code of 0.
                iAnzSollVk++;
                iRetVal = verkauf.insertVerkauf(ref strSalesperson, barfound ? strArtNr : string.Empty, barfound ? iPosIdent : 0, barfound ? string.Empty : strEAN, strKassenNr, iBonID, 1, strKassenNr, strBranch, string.Empty, dt, dPrice, strWaehrung, strPersonal, strKunde);
                if (iRetVal == 0)
                {
                    // As for returns, only modes other than ModusDALTETECPlenty and ModusStandard
                    // store column 11 as the register's last external sales ID.
                    switch (iModus)  // ID nur Abspeichern, wenn kein USt.-Klärungsfall (sonst ID doppelt).
                    {
                        case ModusDALTETECPlenty:
                        case ModusStandard:
                            break;
                        default:
                            kasse.setLetzteExterneIDVerkauf(vStr[11].Trim());
                            break;
                    }
                    iAnzVk++;
                }
            }
            // A non-zero return code from either insert is logged with the code and rejects the
            // line, which marks the file as failed in the caller.
            if (iRetVal != 0)
            {
                addText(string.Format("Fehler beim Einfügen in VERKFEHL. Fehlercode {1}. EAN {0}. ", strEAN, iRetVal));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Methode kopiert eine Datei in ein Verzeichnis und loescht die Datei im Quellverzeichnis.
        /// </summary>
        /// <param name="strDir">Quell + Zielverzeichnis.</param>
        /// <param name="strExtension">Dateiendung, nach der gesucht werden soll.</param>
        /// <param name="strSection">Orchestrator - Section aus der HISINI.</param>
        private static void loescheVerarbeitet(string strDir, string strExtension, string strSection)
        {
            // Any exception during the purge is swallowed, so cleanup cannot make an import fail.
            try
            {
                // LoeschTage defaults to 30, and 0 or a negative value is raised to 1, so files
                // written within the last day are kept; with 30 the cutoff lies 30 days before
                // now.
                int iAnzTage = MiroRo.MiroRoNET.GetIniGlobal(strSection, "LoeschTage", 30);
                if (iAnzTage <= 0)
                {
                    iAnzTage = 1;
                }
                DateTime dateTime = System.DateTime.Now.AddDays(iAnzTage * -1);

                // Verarbeitete Dateien löschen.
                string strDirTemp = Path.Combine(strDir, "Verarbeitet");
                // Only the Verarbeitet and Fehler subfolders beneath strDir are purged, never
                // strDir itself, so files waiting for import are not touched.
                if (Directory.Exists(strDirTemp))
                {
                    loescheVerarbeitet(dateTime, new DirectoryInfo(strDirTemp), strExtension);
                }

                // Fehlerhaft verarbeitete Dateien löschen.
                strDirTemp = Path.Combine(strDir, "Fehler");
                if (Directory.Exists(strDirTemp))
                {
                    loescheVerarbeitet(dateTime, new DirectoryInfo(strDirTemp), strExtension);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Methode zum Löschen von Dateien.
        /// </summary>
        /// <param name="dt">Zeitangabe, wann eine Datei geloescht werden soll.</param>
        /// <param name="strExtension">Dateiendung nach der gesucht werden soll.</param>
        private static void loescheVerarbeitet(DateTime dt, DirectoryInfo di, string strExtension)
        {
            // Recursive part: it first purges the subfolders, then deletes this folder's matching
            // files whose LastWriteTime is before dt, and finally removes the folder if it is
            // empty.
            if (Directory.Exists(di.FullName) == false)
            {
                return;
            }
            // Children are handled first, so a time-stamped folder emptied here is already gone
            // when its parent is tested for emptiness; the top Verarbeitet or Fehler folder can be
            // removed the same way.
            foreach (DirectoryInfo diTemp in di.GetDirectories())
            {
                loescheVerarbeitet(dt, diTemp, strExtension);
            }
            // Only files with the given extension are deleted; any other file keeps its folder
            // from being removed.
            foreach (FileInfo fileInfo in di.GetFiles(string.Format("*{0}", strExtension)))
            {
                if (fileInfo.LastWriteTime < dt)
                {
                    try
                    {
                        // A failing delete is ignored, and the file is tried again on the next
                        // purge.
                        File.Delete(fileInfo.FullName);
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            if (di.GetFileSystemInfos().Length == 0)
            {
                // Das Verzeichnis ist leer. Löschung versuchen.
                try
                {
                    // Directory.Delete without recursion only succeeds on an empty folder; an
                    // error, e.g. from a file created in the meantime, is ignored.
                    Directory.Delete(di.FullName);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Methode zum Senden einer Mail bei Erfolg oder Misserfolg.
        /// </summary>
        /// <param name="section">Orchestrator - Section aus der HISINI.</param>
        /// <param name="bError">True, wenn Fehlerfall.</param>
        private static void sendMail(string section, bool bError)
        {
            // Sends one notification per file. It reads sender, recipient, server and credentials
            // from the section, takes subject and body from the INI or the built-in defaults, and
            // logs start and end to the protocol.
            if (bError)
            {
                TaldeVik.DBCode.Write_Prot("Import ORC: Verkäufe/Rücknahmen: Start Mailversand bei Fehler.");
            }
            else
            {
                TaldeVik.DBCode.Write_Prot("Import ORC: Verkäufe/Rücknahmen: Start Mailversand bei Erfolg.");
            }

            string sFrom = MiroRo.MiroRoNET.GetIniGlobal(section, "MailFrom", string.Empty).Trim();
            string sTo = MiroRo.MiroRoNET.GetIniGlobal(section, "MailTo", string.Empty).Trim();
            string sServer = MiroRo.MiroRoNET.GetIniGlobal(section, "MailServer", string.Empty).Trim();
            string sUser = MiroRo.MiroRoNET.GetIniGlobal(section, "MailUser", string.Empty).Trim();
            string sPass = MiroRo.MiroRoNET.GetIniGlobal(section, "MailPass", string.Empty).Trim();

            // All five values are required; otherwise only a protocol line is written and no mail
            // is attempted.
            if (sFrom.Length == 0 || sTo.Length == 0 || sServer.Length == 0 || sUser.Length == 0 || sPass.Length == 0)
            {
                TaldeVik.DBCode.Write_Prot("Import ORC: Verkäufe/Rücknahmen: SMTP - Daten unvollstaendig.");
                return;
            }

            using (MailMessage mailMessage = new MailMessage(sFrom, sTo))
            {
                if (bError)
                {
                    mailMessage.Subject = MiroRo.MiroRoNET.GetIniGlobal(section, "MailSubjectError", "Fehler beim Import von Verkäufen/Rücknahmen.").Trim();
                    mailMessage.Body = MiroRo.MiroRoNET.GetIniGlobal(section, "MailMessageError", "Fehler beim Import von Verkäufen/Rücknahmen.").Trim();
                }
                else
                {
                    mailMessage.Subject = MiroRo.MiroRoNET.GetIniGlobal(section, "MailSubjectSuccess", "Import von Verkäufen/Rücknahmen erfolgreich.").Trim();
                    mailMessage.Body = MiroRo.MiroRoNET.GetIniGlobal(section, "MailMessageSuccess", "Import von Verkäufen/Rücknahmen erfolgreich.").Trim();
                }
                // MailPort defaults to 0 and MailSSL to off; only the value 1 enables SSL.
                using (SmtpClient client = new SmtpClient(sServer, MiroRo.MiroRoNET.GetIniGlobal(section, "MailPort", 0)))
                {
                    client.EnableSsl = MiroRo.MiroRoNET.GetIniGlobal(section, "MailSSL", 0) == 1 ? true : false;
                    client.UseDefaultCredentials = false;
                    client.Credentials = new System.Net.NetworkCredential(sUser, sPass);
                    try
                    {
                        // The validation callback is set on ServicePointManager and so applies to
                        // every later TLS connection of the process, not only to this mail.
                        System.Net.ServicePointManager.ServerCertificateValidationCallback = new System.Net.Security.RemoteCertificateValidationCallback(MyRemoteServerCertificateValidationCallback);
                        client.Send(mailMessage);
                    }
                    catch (Exception ex)
                    {
                        TaldeVik.DBCode.Write_Prot("Import ORC: Verkäufe/Rücknahmen: Fehler aufgetreten beim Senden.");
                        if (ex.Message != null)
                        {
                            TaldeVik.DBCode.Write_Prot("Exception: " + ex.Message);
                        }
                        // A failed send returns before the end line, so the protocol shows a start
                        // line without an end line for that mail.
                        return;
                    }
                }
            }

            if (bError)
            {
                TaldeVik.DBCode.Write_Prot("Import ORC: Verkäufe/Rücknahmen: Ende Mailversand bei Fehler.");
            }
            else
            {
                TaldeVik.DBCode.Write_Prot("Import ORC: Verkäufe/Rücknahmen: Ende Mailversand bei Erfolg.");
            }
        }

        /// <summary>
        /// Returns true only for SslPolicyErrors.None, so a certificate with a name mismatch, chain
        /// error or missing certificate is rejected.
        /// </summary>
        private static bool MyRemoteServerCertificateValidationCallback(object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors)
        {
            return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
        }

        // Liefert den Orchesrator - Abschnitt in der HIS.INI.
        public static string getIniSection(int iModus)
        {
            // ModusMaster24,  0
            // ModusAlrovanMarkplatz, 2
            // ModusShopfair24, 3
            // ModusRieker24, 4
            // ModusElvarelPlenty, 5
            // ModusDALTETECPlenty, 6
            // ModusRundS_TB, 7
            // ModusStandard, 99 
            switch (iModus)
            {
                // ModusMaster24 shares the default branch with every unlisted number, and
                // ModusStandard has no case of its own, so the check inside returns
                // UmsatzimportSTD for it; e.g. 1 or 8 give the Orchestrator section.
                case ModusMaster24:
                default:
                    if (iModus == ModusStandard)
                    {
                        return GlobalIniSectionStandard;
                    }
                    else
                    {
                        return GlobalIniSection;
                    }
                case ModusAlrovanMarkplatz:
                    return GlobalIniSectionAlrovan;
                case ModusShopfair24:
                    return GlobalIniSectionShopfair24;
                case ModusRieker24: 
                    return GlobalIniSectionRieker24;
                case ModusElvarelPlenty:
                    return GlobalIniSectionElvarelPlenty;
                case ModusDALTETECPlenty:
                    return GlobalIniSectionDALTETECPlenty;
                case ModusRundS_TB:
                    return GlobalIniSectionRundS_TB;
            }
        }
    }
}
