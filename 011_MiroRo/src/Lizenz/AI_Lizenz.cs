#region using
// .NET
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Web;
using System.Management;
// DB
using TaldeVik;
// ihs
#endregion using
namespace MiroRo.Lizenz
{
    /// <summary>
    /// HIS-ErgänzungsModul
    /// ---
    /// 
    /// Klasse AI_Lizenz
    /// </summary>
    public static class AI_Lizenz
    {
        #region Konstanten
        /// <summary>
        /// Fallback key used whenever the caller passes an empty crypto key. Only string.Empty
        /// triggers the fallback; a null key is passed on unchanged. The same key must be used for
        /// reading and writing the INI value, otherwise the stored settings never compare equal to
        /// the new ones.
        /// </summary>
        private const string m_strCryptoKey_AILizenz = "<CRYPTO_KEY>";

        // Absender-E-Mail
        private const string m_strAI_EMailAbsender = "lizenzinfo@mail.example";
        /// <summary>
        /// Connection settings that are copied into locals and handed to HISMail.SendEmail when the
        /// activation mail is sent: sender, server, login name, password and port all come from
        /// these constants.
        /// </summary>
        private const string m_strAI_EMailSMTPServer = "smtp.mail.example";
        private const string m_strAI_EMailAnmeldename = "<SMTP_USER>";
        private const string m_strAI_EMailPasswort = "<SMTP_PASSWORD>";
        private const int m_iAI_EMailPort = 587;
        private const bool m_bAI_EMailSSL = true;

        // E-Mail-Empfaenger
        private const string m_strAI_EMailEmpfaenger_Lizenz = "pos-info@vendor.example";
        /// <summary>
        /// Blind-copy recipients, each chosen by one letter in strEMailKopieKZ: E selects this one,
        /// and S, T and V select the three that follow.
        /// </summary>
        private const string m_strAI_EMailEmpfaenger_Entwicklung = "entwicklung@vendor.example";
        private const string m_strAI_EMailEmpfaenger_Support = "support@vendor.example";
        private const string m_strAI_EMailEmpfaenger_Technik = "technik@vendor.example";
        private const string m_strAI_EMailEmpfaenger_Vertrieb = "vertrieb@vendor.example";
        #endregion Konstanten
        #region Lizenzaktivierung
        /// <summary>
        /// Prüft ob die gespeicherten Lizenz-Einstellungen
        /// den aktuellen Lizenz-Einstellungen entsprechen
        /// (ohne Dialog)
        /// </summary>
        /// <param name="strModul">Name des Moduls</param>
        /// <param name="strIniDatei">Name der INI Datei, normalerweise HisSql.ini</param>
        /// <param name="strIniDatei_Bereich">Bereich in der INI Datei wo der Schlüssel eingetragen ist</param>
        /// <param name="strIniDatei_Key">Schlüssel mit verschlüsselten Lizenz-Einstellungen</param>
        /// <param name="strCryptoKey">Cryptokey mit welchem die Werte in der INI-Datei verschlüsselt sind. Wird "" übergeben dann wird m_strCryptoKey_AILizenz verwendet</param>
        /// <param name="slistLizenzParameter">Aktuelle Lizenz-Einstellungen</param>
        /// <returns>true: Lizenz ist akzeptiert / false: Lizenz noch nicht akzeptiert</returns>
        public static bool LizenzAktivierung(string strModul, string strIniDatei, string strIniDatei_Bereich, string strIniDatei_Key, string strCryptoKey, SortedList<int, AI_LizenzParameter> slistLizenzParameter, SortedList<string, string> slistLizenzParameter_NEU)
        {
            // Needed only because the full overload takes bDeaktivieren by ref. With the dialog
            // switched off, that overload never changes it.
            bool bDeaktivieren = false;
            // Runs the check with the dialog switched off. Matching settings return true. Any
            // difference returns false, and nothing is written to the INI file.
            return LizenzAktivierung(strModul, strIniDatei, strIniDatei_Bereich, strIniDatei_Key, strCryptoKey, slistLizenzParameter, slistLizenzParameter_NEU, "", false, false, "", "", ref bDeaktivieren);
        }

        /// <summary>
        /// Prüft ob eine Lizenz gültig ist
        /// und listet die einzelnen Lizenzkomponenten auf
        /// Hier können ein paar Zusatzinformationen bzw. einstellbare Dialoge aufgerufen werden 
        /// </summary>
        /// <param name="strModul">Name des Moduls</param>
        /// <param name="strIniDatei">Name der INI Datei, normalerweise HisSql.ini</param>
        /// <param name="strIniDatei_Bereich">Bereich in der INI Datei wo der Schlüssel eingetragen ist</param>
        /// <param name="strIniDatei_Key">Schlüssel mit verschlüsselten Lizenz-Einstellungen</param>
        /// <param name="strCryptoKey">Cryptokey mit welchem die Werte in der INI-Datei verschlüsselt sind. Wird "" übergeben dann wird m_strCryptoKey_AILizenz verwendet</param>
        /// <param name="slistLizenzParameter">Aktuelle Lizenz-Einstellungen</param>
        /// <param name="strTextHinweis">kann ein einstellbarer Text sein. Ist bDialogAnzeigen = true und strTextHinweis == "" dann wird eine zusätzlicher Hinweis-Text angezeigt</param>
        /// <param name="bDialogAnzeigen">true zeigt den Dialog für die Lizenzänderung / false zeigt keinen Dialog</param>
        /// <param name="strEMailZusatztext">Zusätzlicher Hinweistext für die Aktivierungs-E-Mail</param>
        /// <param name="strEMailKopieKZ">Kennzeichen für Blindkopien der Aktivierungs-E-Mail (E, S, T, V)</param>
        /// <param name="bDeaktivieren">true, wenn die Lizenz im Dialog deaktiviert wurde</param>
        /// <returns>true: Lizenz akzeptiert / false: Lizenz abgelehnt</returns>
        public static bool LizenzAktivierung(string strModul, string strIniDatei, string strIniDatei_Bereich, string strIniDatei_Key, string strCryptoKey, SortedList<int, AI_LizenzParameter> slistLizenzParameter, SortedList<string, string> slistLizenzParameter_NEU, string strTextHinweis, bool bDialogAnzeigen, bool bAbbruchErlaubt, string strEMailZusatztext, string strEMailKopieKZ, ref bool bDeaktivieren)
        {
            // Holds the stored settings split back into one value per parameter name. It is filled
            // only on the dialog path and is used to label each line as NEU, unchanged or NEU/ALT.
            SortedList<string, string> slistAKTUELL = new SortedList<string, string>();
            // Speicher Lizenz-Einstellungen - aktuelle Einstellungen
            // (ggf. werden sie auch gespeichert wenn die Lizenz entfernt wird)
            string strLizenzEinstellungen, strLizenzEinstellungen_NEU, strLizenzEinstellungen_NEU_Crypt;
            int iPosLizenzParameter;
            string strName, strValue;
            int iParaLaenge;
            string strValuePara_NEU;
            bool bDateiDeleted = false;

            // The check compares against string.Empty, so only an empty string selects the class
            // key.
            if (strCryptoKey == string.Empty) strCryptoKey = m_strCryptoKey_AILizenz;

            // The stored value is decrypted before the comparison below. strLizenzEinstellungen
            // therefore holds plain text in the same fixed-width layout that the following loop
            // builds.
            strLizenzEinstellungen = QuaneNex.Entschluesselung(MiroRoNET.GetIni(strIniDatei_Bereich, strIniDatei_Key, "", strIniDatei), strCryptoKey);

            strLizenzEinstellungen_NEU = "";
            // SortedList iterates in ascending int key order, so these keys fix the position of
            // every parameter inside the settings string. Reading and writing must use the same
            // keys and lengths.
            foreach (KeyValuePair<int, AI_LizenzParameter> de in slistLizenzParameter)
            {
                strName = de.Value.getName();
                iParaLaenge = de.Value.getLaenge();
                if (slistLizenzParameter_NEU.ContainsKey(strName))
                {
                    strValuePara_NEU = slistLizenzParameter_NEU[strName];
                }
                else
                {
                    strValuePara_NEU = "";
                }
                // Each value is padded with '#' to its parameter length. Example: A with length 3
                // and value "12", then B with length 5 and value "XY", gives "12#XY###". PadRight
                // never shortens a value, so values are expected to fit their length. A name
                // missing from slistLizenzParameter_NEU contributes only '#' characters.
                strLizenzEinstellungen_NEU += strValuePara_NEU.PadRight(iParaLaenge, '#');
            }
            // The encrypted form is prepared here but is written to the INI file only after the
            // activation mail has been sent successfully.
            strLizenzEinstellungen_NEU_Crypt = QuaneNex.Verschluesselung(strLizenzEinstellungen_NEU, strCryptoKey);

            // Plain exact string comparison. Any difference in a value, in padding or in parameter
            // order counts as changed settings.
            if (strLizenzEinstellungen != strLizenzEinstellungen_NEU)
            {
                // Without the dialog a mismatch falls through. bDateiDeleted stays false, so the
                // method returns false and leaves the INI file and bDeaktivieren untouched.
                if (bDialogAnzeigen)
                {
                    if (strTextHinweis == string.Empty)
                    {
                        strTextHinweis = "Ihre Lizenz-Einstellungen für das Modul " + strModul + " haben sich geändert. Sie müssen die neuen Einstellungen per E-Mail aktivieren, um fortfahren zu können.\r\n";
                        strTextHinweis += "Soll die E-Mail zur Aktivierung der neuen Einstellungen veschickt werden?\r\n";
                    }

                    // Lizenz-Einstellungen auflösen
                    iPosLizenzParameter = 0;
                    foreach (KeyValuePair<int, AI_LizenzParameter> de in slistLizenzParameter)
                    {
                        strName = de.Value.getName();
                        iParaLaenge = de.Value.getLaenge();
                        slistAKTUELL.Add(strName, "");

                        // The stored string is cut into fields of the same lengths in the same
                        // order, and every '#' is removed from each field. Example: "12#XY###"
                        // with lengths 3 and 5 gives A="12" and B="XY". A field that lies beyond
                        // the end of a shorter stored string stays "", as happens with an empty
                        // INI value. Parameter names must be unique, because Add throws on a
                        // duplicate.
                        if (strLizenzEinstellungen.Length >= iPosLizenzParameter + iParaLaenge)
                            slistAKTUELL[strName] = strLizenzEinstellungen.Substring(iPosLizenzParameter, iParaLaenge).Replace("#", "");

                        iPosLizenzParameter += iParaLaenge;
                    }

                    string strTextEinstellungen = "";
                    foreach (KeyValuePair<int, AI_LizenzParameter> de in slistLizenzParameter)
                    {
                        strName = de.Value.getName();
                        // An empty old value is shown as NEU, an equal value is shown plainly, and
                        // a differing value is shown with both NEU and ALT. The same text is
                        // reused in the mail body.
                        if (slistAKTUELL[strName] == string.Empty)
                            strTextEinstellungen += string.Format("{0}: NEU {1}\r\n", strName, slistLizenzParameter_NEU[strName]);
                        else
                            if (slistLizenzParameter_NEU[strName] == slistAKTUELL[strName])
                                strTextEinstellungen += string.Format("{0}: {1}\r\n", strName, slistLizenzParameter_NEU[strName]);
                            else
                                strTextEinstellungen += string.Format("{0}: NEU {1} / ALT {2}\r\n", strName, slistLizenzParameter_NEU[strName], slistAKTUELL[strName]);
                    }

                    strTextHinweis += "\r\n";
                    strTextHinweis += strTextEinstellungen;
                    strTextHinweis += "\r\n";
                    strTextHinweis += "Ja = E-Mail schicken\r\n";
                    strTextHinweis += "Nein = Lizenz deaktvieren\r\n";

                    // Starting with Yes makes the loop show the dialog at least once.
                    DialogResult dlgResult = DialogResult.Yes;
                    // The dialog repeats only after a Yes whose mail could not be sent. A
                    // successful send sets bDateiDeleted and ends the loop. No or Cancel change
                    // dlgResult and also end it.
                    while (dlgResult == DialogResult.Yes && bDateiDeleted == false)
                    {
                        // Cancel is offered only when bAbbruchErlaubt is set. Otherwise the user
                        // must choose between sending the mail and deactivating.
                        dlgResult = MessageBox.Show(strTextHinweis, "ACHTUNG", bAbbruchErlaubt ? MessageBoxButtons.YesNoCancel : MessageBoxButtons.YesNo);
                        switch (dlgResult)
                        {
                            case DialogResult.Yes:
                                try
                                {
                                    string strInfos = "";
                                    string strNehmer = "UNBEKANNT";
                                    // The mere presence of the HISASP environment variable selects
                                    // the share-based identification. Without it, the licensee
                                    // name and number are read from the registry.
                                    if (System.Environment.GetEnvironmentVariable("HISASP") != null)
                                    {
                                        string strPfad = TaldeVik.DBCode.GetSCHUH();
                                        // For a UNC path containing '$', the share name is taken
                                        // as the licensee. Example: \\srv\kunde$\daten is cut at
                                        // '$' to \\srv\kunde, and the part after the last
                                        // backslash gives "kunde".
                                        if (strPfad.StartsWith(@"\\") && strPfad.Contains(@"$"))
                                        {
                                            strNehmer = strPfad.Substring(0, strPfad.IndexOf(@"$"));
                                            strNehmer = strNehmer.Substring(strNehmer.LastIndexOf(@"\") + 1);
                                        }
                                        else
                                        {
                                            strNehmer = "";
                                            // Otherwise the names of the .txt files in the root of
                                            // that path serve as the identification. Files
                                            // starting with "Protokoll-" are skipped, and the
                                            // remaining names are joined with " / ", e.g. "A / B".
                                            foreach (string strDatei in Directory.GetFiles(Path.GetPathRoot(strPfad), "*.txt"))
                                            {
                                                if (!Path.GetFileNameWithoutExtension(strDatei).StartsWith("Protokoll-"))
                                                {
                                                    if (strNehmer != string.Empty) strNehmer += " / ";
                                                    strNehmer += Path.GetFileNameWithoutExtension(strDatei);
                                                }
                                            }
                                            // If no suitable file was found, "UNBEKANNT" is used
                                            // so that the subject line is never left without a
                                            // name.
                                            if (strNehmer == string.Empty) strNehmer = "UNBEKANNT";
                                        }

                                        strInfos = string.Format("ASP-Freigabe: {0}\r\n", strNehmer);
                                    }
                                    else
                                    {
                                        string strNehmerValue = null;
                                        string strLizenznummerValue = null;
                                        try
                                        {
                                            // Registry.GetValue returns the "UNBEKANNT" default
                                            // when the value is missing, and null when the key
                                            // itself does not exist. The empty catch keeps a
                                            // registry failure from aborting the mail, and both
                                            // values then stay null.
                                            strNehmerValue = (string)Microsoft.Win32.Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Syvono Informatik GmbH\HIS\Windows-Version", "Lizenznehmer", "UNBEKANNT");
                                            strLizenznummerValue = (string)Microsoft.Win32.Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Syvono Informatik GmbH\HIS\Windows-Version", "Lizenznummer", "UNBEKANNT");
                                        }
                                        catch { }

                                        // Null cases are mapped to "UNBEKANNT" here. Only
                                        // strNehmer is kept for the subject line.
                                        strNehmer = strNehmerValue == null ? "UNBEKANNT" : strNehmerValue;
                                        strInfos += string.Format("Lizenznehmer: {0}\r\n", strNehmer);
                                        strInfos += string.Format("Lizenznummer: {0}\r\n", strLizenznummerValue == null ? "UNBEKANNT" : strLizenznummerValue);
                                    }

                                    List<string> slistEmpfaenger = new List<string>();
                                    slistEmpfaenger.Add(m_strAI_EMailEmpfaenger_Lizenz);

                                    string strAbsender = m_strAI_EMailAbsender;
                                    string strAnmeldeName = m_strAI_EMailAnmeldename;
                                    string strPasswort = m_strAI_EMailPasswort;
                                    string strSMTPServer = m_strAI_EMailSMTPServer;
                                    int iPort = m_iAI_EMailPort;
                                    List<string> slistAttachedFiles = null;
                                    bool bSSL = true;

                                    List<string> strlEmpfaengerBCC = null;
                                    // Letters are matched without regard to case, and each of E,
                                    // S, T and V adds one BCC recipient. Other letters are
                                    // ignored. Example: "st" adds Support and Technik. If none of
                                    // the four letters appears, the BCC list stays null.
                                    if (strEMailKopieKZ.ToUpper().Contains("E") || strEMailKopieKZ.ToUpper().Contains("S") || strEMailKopieKZ.ToUpper().Contains("T") || strEMailKopieKZ.ToUpper().Contains("V"))
                                    {
                                        strlEmpfaengerBCC = new List<string>();
                                        if (strEMailKopieKZ.ToUpper().Contains("E"))
                                        {
                                            strlEmpfaengerBCC.Add(m_strAI_EMailEmpfaenger_Entwicklung);
                                        }
                                        if (strEMailKopieKZ.ToUpper().Contains("S"))
                                        {
                                            strlEmpfaengerBCC.Add(m_strAI_EMailEmpfaenger_Support);
                                        }
                                        if (strEMailKopieKZ.ToUpper().Contains("T"))
                                        {
                                            strlEmpfaengerBCC.Add(m_strAI_EMailEmpfaenger_Technik);
                                        }
                                        if (strEMailKopieKZ.ToUpper().Contains("V"))
                                        {
                                            strlEmpfaengerBCC.Add(m_strAI_EMailEmpfaenger_Vertrieb);
                                        }
                                    }
                                    List<string> listEmbeddedAttachements = null;
                                    bool bHTML = false;

                                    // The subject carries the identification found above, so in
                                    // the ASP case it shows the share name or the file names.
                                    string strSubject = "Lizenz-Info " + strNehmer + " / " + strModul + " vom " + DateTime.Now.ToString("dd.MM.yyyy HH:mm") + " Uhr";
                                    string strBody = "KUNDEN-ID:\r\n" + strInfos + "\r\n";
                                    strBody += "EINSTELLUNGEN:\r\n" + strTextEinstellungen + "\r\n";
                                    if (strEMailZusatztext != string.Empty)
                                    {
                                        strBody += "HINWEISE:\r\n";
                                        strBody += strEMailZusatztext + "\r\n";
                                    }
                                    strBody += "FIRMA:\r\n";
                                    // Only the first company record sorted by number goes into the
                                    // body, and the using block disposes it afterwards. An empty
                                    // list throws at the index and ends in the outer catch as
                                    // Fehler 2.
                                    using (MiroRo.Basisdaten.AI_Firma firma = MiroRo.Basisdaten.AI_Firma.getObjList(MiroRo.Basisdaten.AI_Firma.SortModus.sort_nr)[0])
                                    {
                                        if (firma.isValid())
                                        {
                                            strBody += string.Format("Name 1: {0}\r\n", firma.getName1().Trim());
                                            strBody += string.Format("Name 2: {0}\r\n", firma.getName2().Trim());
                                            strBody += string.Format("Strasse: {0}\r\n", firma.getStrasse().Trim());
                                            strBody += string.Format("PLZ: {0}\r\n", firma.getPLZ().Trim());
                                            strBody += string.Format("Ort: {0}\r\n", firma.getOrt().Trim());
                                            strBody += string.Format("Land: {0}\r\n", firma.getLand().Trim());
                                            strBody += "\r\n";
                                        }
                                    }

                                    try
                                    {
                                        // The settings are stored only when SendEmail reports
                                        // success. A false result, or an exception from the send,
                                        // leaves the INI file unchanged and returns to the dialog.
                                        if (HISMail.SendEmail(slistEmpfaenger, strAbsender, strSubject, strBody, strAnmeldeName, strPasswort, strSMTPServer, iPort, slistAttachedFiles, bSSL, null, strlEmpfaengerBCC, bHTML))
                                        {
                                            // Storing the encrypted new settings means the next
                                            // call decrypts a string equal to the new one and
                                            // returns true without any dialog.
                                            MiroRoNET.SetIni(strLizenzEinstellungen_NEU_Crypt, strIniDatei_Bereich, strIniDatei_Key, strIniDatei);
                                            bDateiDeleted = true;
                                            bDeaktivieren = false;
                                        }
                                        else
                                        {
                                            // The error text held in HISMail.ERROR is preferred.
                                            // If it is empty, the last exception kept by HISMail
                                            // is shown instead.
                                            string strMeldung = "Fehler 1 beim Versand der Aktivierungs-E-Mail:\r\n\r\n" + (HISMail.ERROR != null && HISMail.ERROR != string.Empty ? HISMail.ERROR + "\r\n\r\n" : (HISMail.lastex != null ? HISMail.lastex.ToString() : ""));
                                            MessageBox.Show("Fehler 1: Aktivierungs-E-Mail konnte nicht versandt werden!\r\n" + strMeldung);
                                        }
                                    }
                                    catch (System.Exception exErr)
                                    {
                                        string strMsgErr = "Fehler 1 beim Versand der Aktivierungs-E-Mail: " + exErr.Message;
                                        if (exErr.InnerException != null) strMsgErr = strMsgErr + "\r\n" + exErr.InnerException.ToString();
                                        MessageBox.Show("Fehler 1: Aktivierungs-E-Mail konnte nicht versandt werden!\r\n" + strMsgErr);
                                    }
                                }
                                catch (Exception err)
                                {
                                    // Catches failures before the send itself, such as reading the
                                    // share root, the company lookup or building the mail. The
                                    // loop then shows the dialog again.
                                    MessageBox.Show("Fehler 2: Aktivierungs-E-Mail konnte nicht versandt werden!\r\n" + err.Message);
                                }
                                break;
                            case DialogResult.No:
                                // Choosing No deactivates the licence. The loop ends and the
                                // method returns false.
                                bDateiDeleted = false;
                                bDeaktivieren = true;
                                // Replaces the stored settings with an empty value, so the old
                                // activation is no longer kept in the INI file.
                                MiroRoNET.SetIni("", strIniDatei_Bereich, strIniDatei_Key, strIniDatei);
                                break;
                            default:
                                // Cancel leaves the INI file as it is and reports neither
                                // activation nor deactivation.
                                bDateiDeleted = false;
                                bDeaktivieren = false;
                                break;
                        }
                    }
                }
            }
            else
            {
                // Settings already match the stored ones, so the licence counts as accepted
                // without any dialog or mail.
                bDateiDeleted = true;
            }
            // true only when the settings matched or the activation mail was sent. Deactivation,
            // Cancel and a mismatch without the dialog all return false.
            return bDateiDeleted;
        }
        #endregion
        #region Lizenzparameter
        /// <summary>
        /// Beschreibt einen Lizenzparameter (Name und Länge)
        /// </summary>
        public class AI_LizenzParameter
        {
            #region private - Felder
            /// <summary>
            /// Length and name fix the width and label of one field in the fixed-width settings
            /// string. The caller's int key in the SortedList decides where the field sits.
            /// </summary>
            private int m_iLaenge;
            private string m_strName = "";
            #endregion private Felder
            #region public - Methoden
            /// <summary>
            /// Konstruktor
            /// </summary>
            /// <param name="strName">Name des Lizenzparameters</param>
            /// <param name="iLaenge">Länge des Lizenzparameters</param>
            public AI_LizenzParameter(string strName, int iLaenge)
            {
                m_strName = strName;
                m_iLaenge = iLaenge;
            }
            /// <summary>
            /// Gibt Namen des Lizenzparameters zurück
            /// </summary>
            /// <returns>Name</returns>
            public string getName()
            {
                return m_strName;
            }
            /// <summary>
            /// Gibt Länge des Lizenzparameters zurück
            /// </summary>
            /// <returns>Länge</returns>
            public int getLaenge()
            {
                return m_iLaenge;
            }
            #endregion public Methoden
        }
        #endregion
        #region Schnittstellenenum
        /// <summary>
        /// zum Angeben des aufrufenden Services in der SPoCC.Service
        /// </summary>
        public enum LizenzAktivierungTyp
        {
            /// <summary>
            /// aufrufender Service ist ein mobiles Gerät (16.09.2020 APP)
            /// </summary>
            MobileApp = 1
        }
        #endregion
    }
}
