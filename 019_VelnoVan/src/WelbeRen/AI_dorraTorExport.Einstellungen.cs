/*
 * Saves, loads and checks one shop's export settings, kept in an ini section named "HISSHOP_" plus
 * the shop number, and runs the export's side tasks: writing ticks into a table, calling a trigger
 * URL, fetching Shoedex pictures and filing them under articles, flagging shop articles for a full
 * export, and counting seconds since 1992. SchreibeIni and the three single-key writers save
 * settings. LeseEinstellungen fills the shared m_Einstellungen field through LeseIni and checks
 * the transfer target; URLTrigger reads that same field, so it needs a successful load first.
 * ShoedexImport runs ShoedexFTPImport and then ShoedexBildzuordnung, and each of these reloads the
 * settings into its own local object. The first fills the "Shoedex" folder under the DBF path, and
 * the second empties that folder into the picture tree.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Windows.Forms;
using HISForm.Tools;
using MiroRo.Artikel;
using MiroRo.Misc;
using MiroRo;
using TaldeVik;
using System.Diagnostics;
using VelnoVan;
using System.Linq;

namespace WelbeRen
{
    /// <summary>
    ///     Export für Projekt dorraTor
    /// </summary>
    public partial class AI_dorraTorExport : AI_Modell
    {
        /// <summary>
        ///     Schreibt dorraTor-Einstellungen in die HisNetBau.ini
        /// </summary>
        /// <param name="strIShopNr">
        ///     strIShopNr = ISHOPNR aus der ISHOPEXP.DBF
        /// </param>
        /// <param name="Einstellungen">dorraTor-Einstellungen</param>
        /// <param name="strIniDatei">Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>
        ///     1 = Verlauf OK
        ///     0 = Parameterfehler
        /// </returns>
        public static int SchreibeIni(string strIShopNr, AI_dorraTorEinstellungen Einstellungen, string strIniDatei)
        {
            // No step below changes this value, so callers get 1 whenever all the writes finish
            // without throwing.
            int retWert = 1;

            // The given path is replaced by what getIniDatei_HisIShop returns for it, and every
            // SetIni call below writes to that result.
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei);

            // One section per shop keeps shops apart even though they use the same key names; for
            // example, shop number "3" writes to section "HISSHOP_3".
            string strSektion = "HISSHOP_" + strIShopNr;

            // Booleans are stored as "1" or "0". Most string settings are passed through TrimEnd
            // so that trailing blanks don't reach the file.
            MiroRoNET.SetIni(Einstellungen.bBildinfoInXML ? "1" : "0", strSektion, "BildInfoInXML", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bNurAktiveArtikel ? "1" : "0", strSektion, "NurAktiveArtikel", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bNurArtikelMitBestand ? "1" : "0", strSektion, "NurArtikelMitBestand",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bAktivExport ? "1" : "0", strSektion, "AktivExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bAustauschNetz ? "1" : "0", strSektion, "AustauschNetz", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strNetzPfad.TrimEnd(), strSektion, "NetzPfad", strIniDatei);
            // Integer settings are handed to SetIni as they are, with no "1"/"0" mapping and no
            // trimming.
            MiroRoNET.SetIni(Einstellungen.iFTPArt, strSektion, "FTPArt", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPServer.TrimEnd(), strSektion, "FTPServer", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPBenutzer.TrimEnd(), strSektion, "FTPBenutzer", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPPasswort.TrimEnd(), strSektion, "FTPPasswort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iPort, strSektion, "FTPPort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bPassiv ? "1" : "0", strSektion, "FTPPassiv", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPVerzeichnis.TrimEnd(), strSektion, "FTPVerzeichnis", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPDatenVerzeichnis.TrimEnd(), strSektion, "FTPDatenVerzeichnis",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPBilderVerzeichnis.TrimEnd(), strSektion, "FTPBilderVerzeichnis",
                strIniDatei);
            // This is the key that schreibeINI_FTPFingerprint also writes on its own, so both
            // routes keep the same value.
            MiroRoNET.SetIni(Einstellungen.strFTPFingerprint.TrimEnd(), strSektion, "FTPFingerprint", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPTimeout, strSektion, "FTPTimeout", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bBackupXML ? "1" : "0", strSektion, "BackupXML", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iBackupXML_Tage, strSektion, "BackupXML_Tage", strIniDatei);
            // Unlike most strings here, the backup directory is written untrimmed. The custom
            // property ID string below is also written untrimmed.
            MiroRoNET.SetIni(Einstellungen.strBackupXML_Verzeichnis, strSektion, "BackupXML_Verzeichnis", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bErweiterterArtikelexport ? "1" : "0", strSektion, "ErwArtikelExport",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iCustPropExport, strSektion, "CustPropExport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strCustPropExportIDs, strSektion, "CustPropExportIDs", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bURLTrigger ? "1" : "0", strSektion, "URLTriggerAktiv", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strURLTrigger.TrimEnd(), strSektion, "URLTrigger", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strSortierung.TrimEnd(), strSektion, "Sortierung", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bBilduebertragung ? "1" : "0", strSektion, "Bilduebertragung", strIniDatei);
            // The category list is joined into one comma-separated value. For example, {"A","B"}
            // builds "A,B," and the TrimEnd below turns it into "A,B". An empty list gives "".
            string strKategorien = "";
            foreach (string strKategorie in Einstellungen.listBildKategorien)
            {
                strKategorien = strKategorien + strKategorie + ",";
            }
            // TrimEnd removes every trailing comma, not just the last separator. A last category
            // that itself ends in a comma loses that comma as well.
            strKategorien = strKategorien.TrimEnd(',');
            MiroRoNET.SetIni(strKategorien, strSektion, "BildKategorien", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bKompBildKatModus ? "1" : "0", strSektion, "KompBildKatModus", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bBildKat2Stellig ? "1" : "0", strSektion, "BildKat2Stellig", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bNurDefinierteAufloesung ? "1" : "0", strSektion, "NurDefinierteBildformate",
                strIniDatei);
            // The Shoedex block repeats the main FTP settings under keys prefixed "Shoedex".
            // ShoedexFTPImport and ShoedexBildzuordnung read these keys back through LeseIni.
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexAktiv ? "1" : "0", strSektion, "ShoedexFTPAktiv", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexAustauschNetz ? "1" : "0", strSektion, "ShoedexFTPAustauschNetz",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexNetzVerzeichnis.TrimEnd(), strSektion,
                "ShoedexFTPNetzVerzeichnis", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexArt, strSektion, "ShoedexFTPArt", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexServer.TrimEnd(), strSektion, "ShoedexFTPServer", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexBenutzer.TrimEnd(), strSektion, "ShoedexFTPBenutzer",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexPasswort.TrimEnd(), strSektion, "ShoedexFTPPasswort",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexPort, strSektion, "ShoedexFTPPort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexPassiv ? "1" : "0", strSektion, "ShoedexFTPPassiv", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexVerzeichnis.TrimEnd(), strSektion, "ShoedexFTPVerzeichnis",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strFTPShoedexFingerprint.TrimEnd(), strSektion, "ShoedexFTPFingerprint",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexTimeout, strSektion, "ShoedexFTPTimeout", strIniDatei);
            // ShoedexBildzuordnung treats 0 here as "no standard picture" and then skips the copy
            // to the article's main picture file.
            MiroRoNET.SetIni(Einstellungen.iFTPShoedexStandardBildNr, strSektion, "ShoedexFTPStandardBildNr",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexStandardBildVerkleinerung ? "1" : "0", strSektion,
                "ShoedexFTPStandardBildVerkleinerung", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexArtikelNummer ? "1" : "0", strSektion, "ShoedexFTPArtikelnummer",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFTPShoedexBildumrechnung ? "1" : "0", strSektion, "ShoedexFTPBildumrechnung",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bFilialBestaende ? "1" : "0", strSektion, "Filialbestaende", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bDispoDetail ? "1" : "0", strSektion, "DispoDetail", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bIstAufschlag ? "1" : "0", strSektion, "IstAufschlag", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iExportLagerort, strSektion, "ExportLagerort", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.iExportBeschreibungCDATA, strSektion, "ExportBeschreibungCDATA", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateBestaende ? "1" : "0", strSektion, "UpdateBestaende", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdatePreise ? "1" : "0", strSektion, "UpdatePreise", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateTexte ? "1" : "0", strSektion, "UpdateTexte", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateArtikel ? "1" : "0", strSektion, "UpdateArtikel", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateBilder ? "1" : "0", strSektion, "UpdateBilder", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateNeuanlageAusspielen ? "1" : "0", strSektion, "UpdateNeuanlageAusspielen",
                strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateTimeStampBeiKomplettexport ? "1" : "0", strSektion,
                "UpdateTimeStampBeiKomplettexport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateTimeStampBestandBeiKomplettexport ? "1" : "0", strSektion,
                "UpdateTimeStampBestandBeiKomplettexport", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bUpdateTimeStampBestandBeiUpdatexport ? "1" : "0", strSektion,
                "UpdateTimeStampBestandBeiUpdatexport", strIniDatei);
            // The mail recipient fields are trimmed at the end, like the other text settings.
            MiroRoNET.SetIni(Einstellungen.strMailTo.TrimEnd(), strSektion, "MailTo", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strMailToCC.TrimEnd(), strSektion, "MailToCC", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.strMailToBCC.TrimEnd(), strSektion, "MailToBCC", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bDratafen ? "1" : "0", strSektion, "Dratafen", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bIXBEVIO ? "1" : "0", strSektion, "IXBEVIO", strIniDatei);
            MiroRoNET.SetIni(Einstellungen.bNurHauptbilder ? "1" : "0", strSektion, "NurHauptbilder", strIniDatei);
            // The last key written; the fixed key names above are what LeseIni must find, so
            // renaming a key here without changing the reader loses the setting.
            MiroRoNET.SetIni(Einstellungen.bCSVExportRenmebex ? "1" : "0", strSektion, "CSV_Renmebex", strIniDatei);
            return retWert;
        }

        /// <summary>
        ///     Schreibt den FTP-Fingerprint für dorraTor-Export
        /// </summary>
        /// <param name="strIShopNr">ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <param name="strFTPFingerprint">FTP-Fingerprint</param>
        /// <param name="strIniDatei">Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>
        ///     1 = Verlauf OK
        ///     0 = Parameterfehler
        /// </returns>
        public static int schreibeINI_FTPFingerprint(string strIShopNr, string strFTPFingerprint, string strIniDatei)
        {
            // Always 1; the single write below does not change it.
            int retWert = 1;

            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei);

            string strSektion = "HISSHOP_" + strIShopNr;

            // Only this key is touched, and the rest of the shop's section stays as it was.
            MiroRoNET.SetIni(strFTPFingerprint.TrimEnd(), strSektion, "FTPFingerprint", strIniDatei);

            return retWert;
        }

        /// <summary>
        ///     Schreibt den Shoedex-Fingerprint in die Hisnetbau.ini
        /// </summary>
        /// <param name="strIShopNr">HISSHOPEXP-ISHOPNR</param>
        /// <param name="strShoedexFTPFingerprint">Fingerprint</param>
        /// <param name="strIniDatei">Hisnetbau.ini</param>
        /// <returns>1 = alles Ok / 0 = Fehler</returns>
        public static int schreibeINI_ShoedexFTPFingerprint(string strIShopNr, string strShoedexFTPFingerprint,
            string strIniDatei)
        {
            // Always 1 once the write returns without throwing.
            int retWert = 1;

            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei);

            string strSektion = "HISSHOP_" + strIShopNr;

            // ShoedexFTPImport calls this when TestConnection reports a newly determined
            // fingerprint, so later runs start with the stored one.
            MiroRoNET.SetIni(strShoedexFTPFingerprint.TrimEnd(), strSektion, "ShoedexFTPFingerprint", strIniDatei);

            return retWert;
        }

        /// <summary>
        ///     Schreibt Timestamp Bereinigung in HisNetBau.ini
        /// </summary>
        /// <param name="strIShopNr">ISHOPNR laut ISHOPNR.DBF</param>
        /// <param name="strTimeStamp">Timestamp der letzten Bereinigung</param>
        /// <param name="strDebugDatei">VelnoVan.Protokoll</param>
        /// <param name="strIniDatei">Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>1 = Verlauf OK / 0 = Parameterfehler</returns>
        public static int schreibeINI_BackupXML_BereiniungTimeStamp(string strIShopNr, string strTimeStamp,
            string strDebugDatei, string strIniDatei)
        {
            int retWert = 1;

            // Only an empty string is replaced with the shop's debug file from getDebugDatei. A
            // null value is not equal to string.Empty and is passed on unchanged.
            if (strDebugDatei == string.Empty)
            {
                strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr);
            }

            // This overload also receives the debug file, unlike the path lookups in the other
            // writers.
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

            string strSektion = "HISSHOP_" + strIShopNr;
            // The timestamp is written exactly as given, without trimming. The key name must stay
            // spelled as it is for the value to be found again.
            MiroRoNET.SetIni(strTimeStamp, strSektion, "BackupXML_BereiniungTimeStamp", strIniDatei);

            return retWert;
        }

        /// <summary>
        ///     Liest die Einstellungen für dorraTor-Export
        /// </summary>
        /// <param name="strShopNr">strShopNr = ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <param name="strIniDatei">Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>
        ///     1 = okay
        ///     0 = FEHLER
        /// </returns>
        private int LeseEinstellungen(string strShopNr, string strIniDatei)
        {
            int retWert = 1;

            // LeseIni fills m_Einstellungen by reference. A result of 0 stops the load before any
            // check runs.
            if (LeseIni(strShopNr, ref m_Einstellungen, strIniDatei) == 0)
            {
                return 0;
            }
            // Network exchange needs a path that is not blank. Blanks alone, such as "   ", count
            // as missing.
            if (m_Einstellungen.bAustauschNetz && m_Einstellungen.strNetzPfad.Trim().Length == 0)
            {
                return 0;
            }
            if (m_Einstellungen.bAustauschNetz && m_Einstellungen.strNetzPfad.Trim().Length > 0)
            {
                // The folder must already exist when the settings are loaded. It is not created
                // here.
                if (!(Directory.Exists(m_Einstellungen.strNetzPfad)))
                {
                    return 0;
                }
                // Adding a trailing backslash lets callers append file names directly. For
                // example, "X:\Export" becomes "X:\Export\", and a path that already ends in one
                // stays as it is.
                if (!(m_Einstellungen.strNetzPfad.EndsWith("\\")))
                {
                    m_Einstellungen.strNetzPfad = m_Einstellungen.strNetzPfad + "\\";
                }
            }
            // In FTP mode only the server and the user are required. The password, port and
            // directories are not checked here.
            if (!m_Einstellungen.bAustauschNetz && m_Einstellungen.strFTPServer.Trim().Length == 0)
            {
                return 0;
            }
            if (!m_Einstellungen.bAustauschNetz && m_Einstellungen.strFTPBenutzer.Trim().Length == 0)
            {
                return 0;
            }
            // On success, m_Einstellungen holds the loaded values, including any backslash added
            // to strNetzPfad.
            return retWert;
        }


        /// <summary>
        ///     Schreibt den aktuellen Zeitstempel in die HISIFTP.DBF
        /// </summary>
        /// <param name="strIShopNr">ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <param name="dtDatumZeit">Datum und Zeitpunkt des Exports</param>
        /// <param name="strDebugDatei">wohin Fehlermeldungen geschrieben werden</param>
        /// <returns>
        ///     1 = Verlauf OK
        ///     -1 = Fehler
        /// </returns>
        private static int BildWartung(string strIShopNr, DateTime dtDatumZeit, string strDebugDatei)
        {
            // Writes the export time as ticks into every ISHOPFTP row of the shop. The return
            // value is 1 on success, -1 if the table cannot be opened, and 0 after an exception.
            int retWert = 1;

            try
            {
                // If the table is invalid or cannot be selected, the method gives -1 before the
                // loop starts.
                DBDatei iFTP = new DBDatei("ISHOPFTP");

                if (!iFTP.isValid())
                {
                    return -1;
                }
                if (iFTP.select("ISHOPFTP") != DBDatei.SUCCESS)
                {
                    return -1;
                }

                // This is a full scan from the first record, so every row with a matching shop
                // number is updated, not just the first one.
                iFTP.HISTop();
                while (!iFTP.eof())
                {
                    // The shop number is compared using GetStr without trimming, unlike the
                    // GetTrim comparison in SetzeFlagFuerGesamtExport.
                    if (iFTP.GetStr("ISHOPNR") == strIShopNr)
                    {
                        // A row that cannot be locked is skipped and keeps its old TICK value. The
                        // scan still goes on to the remaining rows.
                        if (iFTP.HISLock())
                        {
                            // Ticks are 100-nanosecond units counted from 1 January 0001 and are
                            // stored as decimal text.
                            iFTP.Put("TICK", dtDatumZeit.Ticks.ToString());

                            iFTP.unlock();
                        }
                    }
                    iFTP.HISSkip();
                }
                iFTP.close();
            }
            catch (Exception ex)
            {
                // Any exception is logged to strDebugDatei, and the result becomes 0, which
                // callers can tell apart from the -1 for an open failure.
                DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                retWert = 0;
            }
            return retWert;
        }

        /// <summary>
        ///     Löst einen URL-Trigger aus
        /// </summary>
        /// <param name="strIShopNr">strIShopNr = ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <param name="strDebugDatei">strDebugDatei = wohin Fehlermeldungen geschrieben werden</param>
        /// <param name="strIniDatei">strIniDatei = Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>
        ///     1 = Verlauf OK
        ///     0 = Fehler
        /// </returns>
        private int URLTrigger(string strIShopNr, string strDebugDatei, string strIniDatei)
        {
            int retWert = 1;

            try
            {
                // A blank trigger URL is logged with the ini file name and returns 0 without any
                // request being made.
                if (m_Einstellungen.strURLTrigger.Trim().Length < 1)
                {
                    DBCode.Write_Prot(string.Format("Es wurde kein Eintrag in der {0} für den URL-Trigger gefunden!",
                        Path.GetFileName(strIniDatei)), strDebugDatei, true);
                    return 0;
                }

                // new Uri throws on a malformed address, and GetResponse throws a WebException on
                // an HTTP error status. The catch below logs both and returns 0.
                WebRequest oRequest = WebRequest.Create(new Uri(m_Einstellungen.strURLTrigger));
                WebResponse oResponse = oRequest.GetResponse();
                // The response body is never read. Reaching the URL and getting a success status
                // is all that counts; the stream and the response are closed to release the
                // connection.
                oResponse.GetResponseStream().Close();
                oResponse.Close();
            }
            catch (Exception ex)
            {
                DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                retWert = 0;
            }
            return retWert;
        }

        /// <summary>
        ///     Import der Shoedex-Bilder
        /// </summary>
        /// <param name="strIShopNr">strIShopNr = ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <param name="strDebugDatei">strDebugDatei = wohin Fehlermeldungen geschrieben werden</param>
        /// <param name="strIniDatei">strIniDatei = Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>1 = okay / 0 = Parameterfehler</returns>
        private static int ShoedexFTPImport(string strIShopNr, string strDebugDatei, string strIniDatei)
        {
            // retWert starts at 0 and is set only in the FTP branch. A run through the network
            // branch therefore returns 0, and a failed file step returns -1 directly.
            int retWert = 0;
            AI_Waiter frmWait = new AI_Waiter();
            // The title and info texts come from DBGetText. The info text receives the shop number
            // and the current date and time as arguments.
            frmWait.TitelText = string.Format("dorraTor-Export / {0}", DBCode.DBGetText(114, 1, 8));
            frmWait.InfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(),
                DateTime.Now.ToLongTimeString());
            // A GetSCHUH value starting with "\\" is a UNC path, and it is shown on an extra line
            // in the wait dialog.
            if (DBCode.GetSCHUH().StartsWith(@"\\"))
            {
                frmWait.InfoText = String.Format("{0}\r\n{1}", frmWait.InfoText, DBCode.GetSCHUH());
            }

            try
            {
                DBCode.Write_Prot("Shoedex FTP-Import wurde gestartet.", strDebugDatei, true);
                // No separator is inserted, so the result is a "Shoedex" subfolder only when
                // GetDBF() ends with a backslash.
                string strShoedexVerzeichnis = DBCode.GetDBF() + "Shoedex";

                if (!(Directory.Exists(strShoedexVerzeichnis)))
                {
                    try
                    {
                        Directory.CreateDirectory(strShoedexVerzeichnis);
                    }
                    catch (Exception ex)
                    {
                        DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                        // A folder that cannot be created ends the import with -1 before any file
                        // is touched.
                        return -1;
                    }
                }

                //Bereits vorhanden Datei als *.SICH im directory ablegen
                string[] strFiles = Directory.GetFiles(strShoedexVerzeichnis, "*.JPG");
                if (strFiles.Length > 0)
                {
                    string strSichDatei;
                    foreach (string strFile in strFiles)
                    {
                        try
                        {
                            // Lowercasing before the replace also catches ".JPG"; for example,
                            // "C:\S\123456_1.JPG" becomes "c:\s\123456_1.sich". The replace
                            // applies to every ".jpg" in the whole path.
                            strSichDatei = strFile.ToLower().Replace(".jpg", ".sich");
                            if (File.Exists(strSichDatei))
                            {
                                // File.Move throws if the target exists, so the older backup is
                                // deleted first, and only the latest backup per picture is kept.
                                File.Delete(strSichDatei);
                            }
                            File.Move(strFile, strSichDatei);
                        }
                        catch (Exception ex)
                        {
                            DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                            // The first failed rename ends the import with -1, and the remaining
                            // pictures stay as they are.
                            return -1;
                        }
                    }
                }

                AI_dorraTorEinstellungen Einstellungen;

                Einstellungen = new AI_dorraTorEinstellungen();
                // This method is static and cannot use m_Einstellungen, so it loads its own copy.
                // The result of LeseIni is ignored here.
                LeseIni(strIShopNr, ref Einstellungen, strIniDatei);
                //Wenn Austausch über das Netz
                if (Einstellungen.bFTPShoedexAustauschNetz)
                {
                    // GetFiles throws if the network folder does not exist. With only a finally
                    // below, that exception leaves this method after the wait dialog has been
                    // closed.
                    string[] strFilesNetz = Directory.GetFiles(Einstellungen.strFTPShoedexNetzVerzeichnis, "*.JPG");
                    //Wenn Dateien im Netzaustauschverzeichnis liegen, diese in das Shoedex-Verzeichnis kopieren
                    if (strFilesNetz.Length > 0)
                    {
                        foreach (string strFilesNetz_item in strFilesNetz)
                        {
                            try
                            {
                                // The check skips files that disappeared between listing and
                                // copying.
                                if (File.Exists(strFilesNetz_item))
                                {
                                    string strHilf;
                                    strHilf = Path.GetFileName(strFilesNetz_item);
                                    // Copy with overwrite followed by Delete acts as a move that
                                    // replaces a picture of the same name in the Shoedex folder.
                                    // The source path rebuilt here is the same file as
                                    // strFilesNetz_item.
                                    File.Copy(Path.Combine(Einstellungen.strFTPShoedexNetzVerzeichnis, strHilf),
                                        Path.Combine(strShoedexVerzeichnis, strHilf), true);
                                    File.Delete(strFilesNetz_item);
                                }
                            }
                            catch (Exception ex)
                            {
                                DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                                return -1;
                            }
                        }
                        DBCode.Write_Prot("Shoedex Datei-Import im Netz wurde beendet.", strDebugDatei, true);
                    }
                }
                else
                {
                    // The wait dialog is shown only for the FTP transfer, not for the network
                    // copy.
                    frmWait.BeginWait();

                    // The stored number is cast to the FTP type, and getProtokoll and getFtpSecure
                    // derive the protocol and the security mode from that same value.
                    AI_FTP.AI_FTPArt ftpArt = (AI_FTP.AI_FTPArt) Einstellungen.iFTPShoedexArt;
                    bool bFingerprintNeuErmittelt = false;

                    // Both switches are set on AI_FTP before the connection test and the download
                    // that follows.
                    AI_FTP.setShowErrorMsg(true);
                    AI_FTP.setGiveUpSecurity(false);
                    // TestConnection receives the stored fingerprint by reference and reports
                    // through bFingerprintNeuErmittelt whether it determined a new one.
                    if (AI_FTP.TestConnection(Einstellungen.strFTPShoedexServer,
                        Einstellungen.strFTPShoedexBenutzer,
                        Einstellungen.strFTPShoedexPasswort,
                        Einstellungen.iFTPShoedexPort,
                        Einstellungen.bFTPShoedexPassiv,
                        AI_FTP.getProtokoll(ftpArt),
                        AI_FTP.getFtpSecure(ftpArt),
                        ref Einstellungen.strFTPShoedexFingerprint,
                        ref bFingerprintNeuErmittelt,
                        Einstellungen.iFTPShoedexTimeout, ""))
                    {
                        if (bFingerprintNeuErmittelt)
                        {
                            // The new fingerprint is written at once, so it is kept even if the
                            // download below fails.
                            schreibeINI_ShoedexFTPFingerprint(strIShopNr, Einstellungen.strFTPShoedexFingerprint,
                                strIniDatei);
                        }
                        // The download result becomes the return value. The same updated
                        // fingerprint is passed on so that the transfer checks the server the test
                        // accepted.
                        retWert = AI_FTP.GetFilesFromFTPServer("*.JPG", strShoedexVerzeichnis,
                            Einstellungen.strFTPShoedexServer,
                            Einstellungen.strFTPShoedexBenutzer, Einstellungen.strFTPShoedexPasswort,
                            Einstellungen.strFTPShoedexVerzeichnis, true,
                            Einstellungen.iFTPShoedexPort, Einstellungen.bFTPShoedexPassiv,
                            AI_FTP.getProtokoll(ftpArt), AI_FTP.getFtpSecure(ftpArt),
                            Einstellungen.iFTPShoedexTimeout, Einstellungen.strFTPShoedexFingerprint);
                    }
                    else
                    {
                        // A failed connection test gives 0 with no download. The pictures that
                        // were already renamed to .sich remain as they are.
                        retWert = 0;
                    }

                    DBCode.Write_Prot("Shoedex FTP-Import wurde beendet.", strDebugDatei, true);
                }
            }
            finally
            {
                try
                {
                    // Errors while closing the dialog are swallowed so they cannot replace the
                    // result or an exception already in progress.
                    frmWait.EndWait();
                }
                catch
                {
                }
            }

            return retWert;
        }

        /// <summary>
        ///     Importierte Shoedex-Bilder den Artikeln zuordnen
        /// </summary>
        /// <param name="strIShopNr">strIShopNr = ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <param name="strDebugDatei">strDebugDatei = wohin Fehlermeldungen geschrieben werden</param>
        /// <param name="strIniDatei">strIniDatei = Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>1 = okay / 0 = Parameterfehler</returns>
        private static int ShoedexBildzuordnung(string strIShopNr, string strDebugDatei, string strIniDatei)
        {
            // No step assigns retWert again, so the method always returns 0, and ShoedexImport
            // ignores that result.
            int retWert = 0;
            // The start message uses the one-argument Write_Prot, while the end message goes to
            // strDebugDatei.
            DBCode.Write_Prot("Shoedex Bildzuordnung wurde gestartet.");

            AI_dorraTorEinstellungen Einstellungen = new AI_dorraTorEinstellungen();
            LeseIni(strIShopNr, ref  Einstellungen, strIniDatei);

            // A value of 0 turns off the copy to the article's main picture file.
            int iStandardBildNr = Einstellungen.iFTPShoedexStandardBildNr;

            string strShoedexVerzeichnis = DBCode.GetDBF() + "Shoedex";
            // The picture root is joined directly with the first three characters of the article
            // number, so it must end with a separator.
            string strBildVerzeichnis = DBCode.GetBILDER();

            // GetFiles throws if the Shoedex folder is missing. This call is outside the per-file
            // try block.
            string[] strFiles = Directory.GetFiles(strShoedexVerzeichnis, "*.JPG");
            string strDatei = "";
            string strArtikelNummer = "";
            string strBildNr = "";
            string strVerzeichnis = "";
            string strDestVerzeichnis = "";
            int iBildNr = 0;
            AI_Artikel artikel = new AI_Artikel();

            // SortedList keys remove duplicates, so each article is converted once even when it
            // has several pictures. Keys are processed in sorted order.
            SortedList listBilder = new SortedList();
            SortedList StandardBilder = new SortedList();

            foreach (string strFileItem in strFiles)
            {
                // The file name is cut after the last backslash of the full path.
                strDatei = strFileItem.Substring(strFileItem.LastIndexOf("\\") + 1);
                if (!Einstellungen.bFTPShoedexArtikelNummer)
                {
                    // Without article-number mode, a name must be exactly 12 characters with '-'
                    // or '_' at index 6. For example, "123456-2.JPG" is 6 + 1 + 1 + 4 characters.
                    if (strDatei.Length != 12)
                    {
                        continue;
                    }
                    if (!(strDatei.Substring(6, 1) == "-") && !(strDatei.Substring(6, 1) == "_"))
                    {
                        continue;
                    }
                }
                else
                {
                    // In article-number mode only a minimum of 7 characters is checked here.
                    // Shorter names are skipped without a log entry.
                    if (strDatei.Length < 7)
                    {
                        continue;
                    }
                }
                try
                {
                    if (!Einstellungen.bFTPShoedexArtikelNummer)
                    {
                        // Normalizing to '_' gives stored names such as "123456_2.JPG". The
                        // article number is the first six characters, and the picture number is
                        // the single character at index 7.
                        strDatei = strDatei.Replace('-', '_');
                        strArtikelNummer = strDatei.Substring(0, 6);
                        strBildNr = strDatei.Substring(7, 1);
                    }
                    else
                    {
                        int iLen = 0;
                        using (AI_Einstellungen eKonfig = new AI_Einstellungen())
                        {
                            // The article number length comes from the configuration for each
                            // file. The using block disposes the settings object right away.
                            iLen = eKonfig.getArtikelLen();
                        }

                        int iPos = strDatei.LastIndexOf('.');
                        // The extension is cut at the last dot. '_' is turned into '-' before
                        // fabtrim, and the picture number is the single character just after the
                        // first iLen characters.
                        string strArtNrFromFile = strDatei.Substring(0, iPos);
                        strArtNrFromFile = strArtNrFromFile.Replace('_', '-');
                        strArtNrFromFile = DBCode.fabtrim(strArtNrFromFile);
                        // Names shorter than iLen + 1 characters make Substring throw. The catch
                        // below then logs the file, and it stays where it is.
                        strBildNr = strArtNrFromFile.Substring(iLen, 1);
                        strArtNrFromFile = strArtNrFromFile.Substring(0, iLen);

                        // A known article number is replaced by the article's internal number, and
                        // the file is renamed to "{IArtNr}_{n}.JPG". Unknown numbers are skipped
                        // without a log entry and stay in the Shoedex folder.
                        if (artikel.loadWithArtikel_Nr(strArtNrFromFile))
                        {
                            strArtikelNummer = artikel.getIArtNr();
                            strDatei = string.Format("{0}_{1}.JPG", strArtikelNummer, strBildNr);
                        }
                        else
                        {
                            continue;
                        }
                    }

                    // prüfen ob Dateinamen korrekt
                    Convert.ToInt32(strArtikelNummer);
                    // A non-numeric article or picture number throws FormatException, which sends
                    // the file to the catch. Because only one character is taken, picture numbers
                    // run from 0 to 9.
                    iBildNr = Convert.ToInt32(strBildNr);

                    //Wenn Standardbild
                    if (iStandardBildNr != 0)
                    {
                        // The picture whose number matches is copied, not moved, to "<root><first
                        // 3>\<artnr>.JPG". For example, article 123456 goes to "…123\123456.JPG",
                        // and the move below can still find the file.
                        if (iStandardBildNr == iBildNr)
                        {
                            strVerzeichnis = strBildVerzeichnis + strArtikelNummer.Substring(0, 3);
                            if (!(Directory.Exists(strVerzeichnis)))
                            {
                                Directory.CreateDirectory(strVerzeichnis);
                            }
                            // File.Copy without overwrite throws if the target exists, so the old
                            // main picture is deleted first.
                            if (File.Exists(strVerzeichnis + "\\" + strArtikelNummer + ".jpg"))
                            {
                                File.Delete(strVerzeichnis + "\\" + strArtikelNummer + ".jpg");
                            }
                            File.Copy(strFileItem, strVerzeichnis + "\\" + strArtikelNummer + ".JPG");
                            // The three timestamps are set to now so the picture carries the time
                            // it was filed rather than the times it arrived with.
                            File.SetCreationTime(strVerzeichnis + "\\" + strArtikelNummer + ".JPG", DateTime.Now);
                            File.SetLastAccessTime(strVerzeichnis + "\\" + strArtikelNummer + ".JPG", DateTime.Now);
                            File.SetLastWriteTime(strVerzeichnis + "\\" + strArtikelNummer + ".JPG", DateTime.Now);
                            if (artikel.loadWithIArtNr(strArtikelNummer))
                            {
                                // The article is marked as having a picture only if its internal
                                // number can be loaded.
                                artikel.setBild(true);
                            }
                            StandardBilder[strArtikelNummer] = 1;
                        }
                    }

                    // Every accepted file ends up in "<root><first 3>\<artnr>\<name>", one folder
                    // per article below its three-character group.
                    strDestVerzeichnis = strBildVerzeichnis + strArtikelNummer.Substring(0, 3) + "\\" +
                                         strArtikelNummer;
                    if (!(Directory.Exists(strDestVerzeichnis)))
                    {
                        Directory.CreateDirectory(strDestVerzeichnis);
                    }
                    // File.Move throws if the target exists, so an older picture with the same
                    // name is removed first.
                    if (File.Exists(strDestVerzeichnis + "\\" + strDatei))
                    {
                        File.Delete(strDestVerzeichnis + "\\" + strDatei);
                    }
                    File.Move(strFileItem, strDestVerzeichnis + "\\" + strDatei);
                    File.SetCreationTime(strDestVerzeichnis + "\\" + strDatei, DateTime.Now);
                    File.SetLastAccessTime(strDestVerzeichnis + "\\" + strDatei, DateTime.Now);
                    File.SetLastWriteTime(strDestVerzeichnis + "\\" + strDatei, DateTime.Now);

                    // The article is queued for conversion only after its file was moved
                    // successfully.
                    listBilder[strArtikelNummer] = 1;
                }

                catch
                {
                    // Any failure for one file is logged and the loop goes on. Steps already done
                    // for that file, such as the main picture copy, are not undone.
                    DBCode.Write_Prot(
                        string.Format("Shoedex Bild {0} konnte nicht zugeordent werden!", strFileItem), strDebugDatei,
                        true);
                }
            }

            //Bilder Umrechnen
            if (Einstellungen.bFTPShoedexBildumrechnung)
            {
                foreach (DictionaryEntry strArtNr in listBilder)
                {
                    // One external process runs per article with "/SHOEDEX <artnr>". WaitForExit
                    // makes the runs strictly one after another, and exceptions from Start are not
                    // caught.
                    Process myProcess = new Process();
                    myProcess.StartInfo.FileName = GlobaleFunktionen.WinShow32;
                    myProcess.StartInfo.Arguments = "/SHOEDEX " + (string) strArtNr.Key;
                    myProcess.Start();
                    myProcess.WaitForExit();
                }
            }

            //Standardbild Verkleinern
            if (Einstellungen.bFTPShoedexStandardBildVerkleinerung)
            {
                foreach (DictionaryEntry strArtNr in StandardBilder)
                {
                    // The same pattern runs once per article that received a main picture, using
                    // the "/STANDARDBILD" argument.
                    Process myProcess = new Process();
                    myProcess.StartInfo.FileName = GlobaleFunktionen.WinShow32;
                    myProcess.StartInfo.Arguments = "/STANDARDBILD " + (string) strArtNr.Key;
                    myProcess.Start();
                    myProcess.WaitForExit();
                }
            }

            // The end message is written even if single files failed, because those failures were
            // logged one by one.
            DBCode.Write_Prot("Shoedex Bildzuordnung wurde beendet.", strDebugDatei, true);
            return retWert;
        }

        /// <summary>
        ///     Startet den Shoedeximport
        /// </summary>
        /// <param name="strIShopNr">strIShopNr = ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <param name="strDebugDatei">strDebugDatei = wohin Fehlermeldungen geschrieben werden</param>
        /// <param name="strIniDatei">strIniDatei = Kompletter Pfad zur HisNetBau.ini</param>
        /// <returns>1 = okay / 0 = Parameterfehler</returns>
        private static int ShoedexImport(string strIShopNr, string strDebugDatei, string strIniDatei)
        {
            // Only a negative result from the FTP step sets -1. The picture assignment runs in
            // every case, including after a failure.
            int retWert = 1;

            //hole die Bilder von Shoedex
            if (ShoedexFTPImport(strIShopNr, strDebugDatei, strIniDatei) < 0)
            {
                retWert = -1;
            }

            // A second wait dialog covers only the assignment step, because the FTP step shows and
            // closes its own.
            AI_Waiter frmWait = new AI_Waiter(true);
            frmWait.TitelText = string.Format("dorraTor-Export / {0}", DBCode.DBGetText(114, 1, 8));
            frmWait.InfoText = DBCode.DBGetText(114, 1, 5, strIShopNr, DateTime.Now.ToLongDateString(),
                DateTime.Now.ToLongTimeString());
            if (DBCode.GetSCHUH().StartsWith(@"\\"))
            {
                frmWait.InfoText = String.Format("{0}\r\n{1}", frmWait.InfoText, DBCode.GetSCHUH());
            }


            frmWait.BeginWait();

            //ordne die Bilder den Artikeln zu und unrechnen
            ShoedexBildzuordnung(strIShopNr, strDebugDatei, strIniDatei);

            try
            {
                // Errors while closing the dialog are swallowed so that the return value is not
                // lost.
                frmWait.EndWait();
            }
            catch
            {
            }

            return retWert;
        }

        /// <summary>
        ///     Setzt das Flag, ob der Artikel im Gesamtexport ist
        /// </summary>
        /// <param name="strIShopNr">strIShopNr = ISHOPNR aus der ISHOPEXP.DBF</param>
        /// <returns>TRUE/FALSE</returns>
        private bool SetzeFlagFuerGesamtExport(string strIShopNr)
        {
            // The method returns false only when ISHOPART cannot be opened. Locking failures on
            // single rows do not change the result.
            bool retWert = true;

            DBDatei iShopArt = new DBDatei("ISHOPART");
            if (!iShopArt.isValid())
            {
                return false;
            }
            if (iShopArt.select("ISHOPART") != DBDatei.SUCCESS)
            {
                return false;
            }
            iShopArt.HISTop();
            // SetAutoAZ is switched off for the whole loop and switched on again before the table
            // is closed.
            iShopArt.SetAutoAZ(false);
            while (!iShopArt.eof())
            {
                // Deleted records are skipped before any other check.
                if (iShopArt.deleted())
                {
                    iShopArt.HISSkip();
                    continue;
                }
                // The shop number is compared after trimming, so stored padding does not block a
                // match.
                if (iShopArt.GetTrim("ISHOPNR") != strIShopNr)
                {
                    iShopArt.HISSkip();
                    continue;
                }
                if (iShopArt.HISLock())
                {
                    // Each locked row of the shop is marked for the full export, receives a copy
                    // of its AKTIV flag, and records whether its untrimmed IARTNR is contained in
                    // m_listBilderliste. Rows that cannot be locked keep their old flags.
                    iShopArt.Put("GESEXPORT", true);
                    iShopArt.Put("GESEXAKTIV", iShopArt.GetBool("AKTIV"));
                    iShopArt.Put("GESEXPOEXP", m_listBilderliste.Contains(iShopArt.GetStr("IARTNR")));
                    iShopArt.unlock();
                }
                iShopArt.HISSkip();
            }
            iShopArt.SetAutoAZ(true);
            iShopArt.close();

            return retWert;
        }

        // Sekunden seit dem 01.01.1992, bei Sommerzeit um eine Stunde erhöht
        private uint GetAZWert()
        {
            // Example: 1992-01-02 12:00:00 local winter time gives 129600 seconds. Within daylight
            // saving time, 3600 more are added.
            DateTime dtZeit_Referenz = new DateTime(1992, 1, 1, 0, 0, 0);
            DateTime dtZeit_Jetzt = DateTime.Now;
            TimeSpan dtZeit_Differenz = dtZeit_Jetzt - dtZeit_Referenz;

            // TotalSeconds includes fractions, and Convert.ToUInt32 rounds to the nearest whole
            // number. A uint covers about 136 years, so values fit until around the year 2128.
            uint retWert = Convert.ToUInt32(dtZeit_Differenz.TotalSeconds);

            if (dtZeit_Jetzt.IsDaylightSavingTime())
            {
                // kein GMT also Zeitanpassung
                retWert = retWert + 3600;
            }
            return retWert;
        }


        /// <summary>
        /// Parses a 14-digit "yyyyMMddHHmmss" text into seconds since 1992-01-01. Any other length
        /// returns 0, and unlike the overload without parameters, no daylight-saving hour is added.
        /// </summary>
        private uint GetAZWert(string strDateTime)
        {
            const int ciDATETIME = 14;

            if (strDateTime.Length != ciDATETIME)
            {
                return 0;
            }
            DateTime dtZeit_Referenz = new DateTime(1992, 1, 1, 0, 0, 0);
            // Non-digit text throws FormatException, and an impossible date throws
            // ArgumentOutOfRangeException; neither is caught here. For example, "19920101010000"
            // becomes 01:00:00 on 1 January 1992.
            DateTime dtZeit_Jetzt = new DateTime(Convert.ToInt32(strDateTime.Substring(0, 4)),
                Convert.ToInt32(strDateTime.Substring(4, 2)), Convert.ToInt32(strDateTime.Substring(6, 2)),
                Convert.ToInt32(strDateTime.Substring(8, 2)), Convert.ToInt32(strDateTime.Substring(10, 2)),
                Convert.ToInt32(strDateTime.Substring(12, 2)));
            TimeSpan dtZeit_Differenz = dtZeit_Jetzt - dtZeit_Referenz;

            // For the example above, the result is 3600. A date before 1992 gives a negative span,
            // which Convert.ToUInt32 rejects with an OverflowException.
            uint retWert = Convert.ToUInt32(dtZeit_Differenz.TotalSeconds);

            return retWert;
        }
    }
}
