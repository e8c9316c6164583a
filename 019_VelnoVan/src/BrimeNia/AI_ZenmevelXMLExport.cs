/*
 * Exports article master data as XML in three ways. schreibeFilterToXML exports the articles
 * listed in a given database file to a path the user picks. schreibeGesamteArtikelToXML exports
 * every non-deleted article, optionally limited to configured seasons, to HisTotal.xml.
 * schreibeGeaenderteArtikelToXML exports articles whose ARTIKEL, PREISGRP or EAN_CODE records
 * carry an AZ value at or after the stored timestamp, to HisDelta.xml. Each entry point first
 * calls LeseIni. getArtikelDaten builds one SyroTix per article, and SchreibeXMLDatei serializes
 * them wrapped in a MelteRa. The total and delta paths then run StartFTP, SchreibeFTP_XML and
 * EndeFTP in that order, and store the run's start time as the next timestamp only after the
 * upload succeeds.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.Windows.Forms;

using System.Xml;
using System.Xml.Serialization;
using System.IO;

using HISForm.Tools;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Misc;
using TaldeVik;
using VelnoVan;

namespace BrimeNia
{
    /// <summary>
    /// Keeps the settings read by LeseIni and the run state in instance fields, so one instance
    /// carries them from the reading step through the export and upload steps of a single run.
    /// </summary>
    public class AI_ZenmevelXMLExport
    {
        /// <summary>
        /// Built in the constructor from the GetDBF path plus an XML subfolder.
        /// </summary>
        private string m_strXMLPfad;
        private string m_strHausWaehrung;


        /// <summary>
        /// Upper bound of the size-index loop in getArtikelDaten; the constructor replaces the
        /// initial 19 with AI_Einstellungen.MaxGroesse.
        /// </summary>
        private int m_iMaxGroesse = 19;
        /// <summary>
        /// Branch/catalog key passed to getVkPreise and getAktivPreis, so it decides which price
        /// set each size gets; read from FILIALE_KATALOG.
        /// </summary>
        private string m_strFiliale_Katalog = "";

        /// <summary>
        /// wird weiterhin verwendet
        /// </summary>
        private string m_strFTPServer = "";
        /// <summary>
        /// wird weiterhin verwendet
        /// </summary>
        private string m_strFTPBenutzer = "";
        /// <summary>
        /// wird weiterhin verwendet
        /// </summary>
        private string m_strFTPPasswort = "";

        /// <summary>
        /// wird weiterhin verwendet
        /// </summary>
        private int m_iPort = 21;
        /// <summary>
        /// wird weiterhin verwendet
        /// </summary>
        private bool m_bPassiv = true;
        /// <summary>
        /// wird weiterhin verwendet
        /// </summary>
        private string m_strFTPVerzeichnis = "";
        /// <summary>
        /// wird weiterhin verwendet
        /// </summary>
        private string m_strFTPDatenVerzeichnis = "";
        /// <summary>
        /// Cast to AI_FTP.AI_FTPArt to choose the protocol and security mode for every FTP call;
        /// read from FTPArt with default 0.
        /// </summary>
        public int m_iFTPArt;
        /// <summary>
        /// Passed by ref to TestConnection, which may replace it; StartFTP writes the new value
        /// back to the ini when the test reports a security change.
        /// </summary>
        public string m_strFTPFingerprint;
        /// <summary>
        /// Timeout for all FTP calls; defaults to AI_FTP.getStandardTimeOut() when the ini has no
        /// entry.
        /// </summary>
        public int m_iFTPTimeout;

        /// <summary>
        /// Last successful upload time as a 14-character string, four-digit year followed by
        /// two-digit month, day, hour, minute and second, as written by SchreibeIni.
        /// </summary>
        private string m_strTimeStamp = "";
        /// <summary>
        /// Seconds value of m_strTimeStamp from GetAZWert(string), compared against each record's
        /// GetAZ(); it is 0 when the stored string is not 14 characters long, so the delta filter
        /// then accepts every record with an AZ value of at least zero.
        /// </summary>
        private uint m_ulTimeStamp;
        /// <summary>
        /// Captured at the start of a total or delta run, before any record is read, and written
        /// back by SchreibeIni; records changed while the export runs therefore have an AZ value at
        /// or after it and are picked up again by the next delta.
        /// </summary>
        private DateTime m_dtTimeStampStart;

        /// <summary>
        /// Chooses between HisTotal.xml and HisDelta.xml both when the file is written and in
        /// SchreibeFTP_XML, so it must be set before either runs; the two export methods set it
        /// first thing.
        /// </summary>
        private bool m_bTotal;
        /// <summary>
        /// Comma-separated season numbers; when blank, the total export keeps every season.
        /// </summary>
        private string m_strSaisonsToExport = "";
        /// <summary>
        /// Passed inverted to AI_FTP.setShowErrorMsg, so FTP error messages are shown only when not
        /// in auto mode.
        /// </summary>
        private bool m_bAutoModus = true;

        /// <summary>
        /// Wird verwendet um Hinweisfenster im Autobetrieb unter KL_Auto.exe zu unterbinden
        /// </summary>
        public AI_ZenmevelXMLExport( bool bAutoModus )
        {
            // Every other setting comes from LeseIni, which each export method calls itself.
            m_bAutoModus = bAutoModus;
            m_strXMLPfad = DBCode.GetDBF() + "XML\\";
            m_iMaxGroesse = AI_Einstellungen.MaxGroesse;
            m_strHausWaehrung = AI_Einstellungen.Waehrung;
        }

        /// <summary>
        /// Reads every export and FTP setting from the ARTIKELGESAMTEXPORT section of the file
        /// resolved by getIniDatei_HisIShop, and derives m_ulTimeStamp from the stored TimeStamp.
        /// </summary>
        private void LeseIni(string strIniDatei)
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");

            string strBlock = "ARTIKELGESAMTEXPORT";

            m_strFiliale_Katalog = MiroRo.MiroRoNET.GetIni(strBlock, "FILIALE_KATALOG", "", strIniDatei);
            // Convert.ToInt32 throws on a non-numeric entry; the exception reaches the caller's
            // catch, and that export returns 0.
            m_iFTPArt = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strBlock, "FTPArt", "0", strIniDatei));
            m_strFTPServer = MiroRo.MiroRoNET.GetIni(strBlock, "FTPServer", "", strIniDatei);
            m_strFTPBenutzer = MiroRo.MiroRoNET.GetIni(strBlock, "FTPBenutzer", "", strIniDatei);
            m_strFTPPasswort = MiroRo.MiroRoNET.GetIni(strBlock, "FTPPasswort", "", strIniDatei);
            // This ini default of "0" overwrites the field's initial 21 whenever the key is
            // missing.
            m_iPort = Convert.ToInt32(MiroRo.MiroRoNET.GetIni(strBlock, "FTPPort", "0", strIniDatei));
            // Passive mode is on only when the value is exactly "1"; any other text, including
            // "true", turns it off.
            m_bPassiv = MiroRo.MiroRoNET.GetIni(strBlock, "FTPPassiv", "1", strIniDatei) == "1";
            m_strFTPVerzeichnis = MiroRo.MiroRoNET.GetIni(strBlock, "FTPVerzeichnis", "", strIniDatei);
            m_strFTPDatenVerzeichnis = MiroRo.MiroRoNET.GetIni(strBlock, "FTPDatenVerzeichnis", "", strIniDatei);
            m_strFTPFingerprint = MiroRo.MiroRoNET.GetIni(strBlock, "FTPFingerprint", "", strIniDatei);
            m_iFTPTimeout = MiroRo.MiroRoNET.GetIni(strBlock, "FTPTimeout", AI_FTP.getStandardTimeOut(), strIniDatei);
            m_strTimeStamp = MiroRo.MiroRoNET.GetIni(strBlock, "TimeStamp", "", strIniDatei);
            // Bad TimeStamp content (non-digits or an impossible date) throws here, which aborts
            // the export through the caller's catch.
            m_ulTimeStamp = GetAZWert(m_strTimeStamp);
            m_strSaisonsToExport = MiroRo.MiroRoNET.GetIni(strBlock, "SaisonsToExport", "", strIniDatei);
        }
        /// <summary>
        /// Stores m_dtTimeStampStart as the new TimeStamp in the format GetAZWert(string) parses
        /// back; the next delta run exports records with an AZ value at or after that moment.
        /// </summary>
        private bool SchreibeIni(string strIniDatei)
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, "");

            string strBlock = "ARTIKELGESAMTEXPORT";

            // D04/D02 zero-pads each part, so the result is always 14 characters for four-digit
            // years, which is the length GetAZWert(string) requires.
            return MiroRo.MiroRoNET.SetIni(
                string.Format(
                                "{0:D04}{1:D02}{2:D02}{3:D02}{4:D02}{5:D02}"
                            , this.m_dtTimeStampStart.Year
                            , this.m_dtTimeStampStart.Month
                            , this.m_dtTimeStampStart.Day
                            , this.m_dtTimeStampStart.Hour
                            , this.m_dtTimeStampStart.Minute
                            , this.m_dtTimeStampStart.Second)
                , strBlock, "TimeStamp", strIniDatei);
        }

        /// <summary>
        /// Persists a fingerprint that TestConnection changed, so later runs connect with the
        /// updated value.
        /// </summary>
        private bool schreibeINI_FTPFingerprint( string strIniDatei )
        {
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop( strIniDatei, "" );

            string strBlock = "ARTIKELGESAMTEXPORT";

            return MiroRo.MiroRoNET.SetIni( m_strFTPFingerprint, strBlock, "FTPFingerprint", strIniDatei );
        }

        /// <summary>
        /// Exports the articles whose IARTNR appears in the database file strDateiname to a file
        /// chosen in a save dialog, with no FTP upload and no timestamp update. Returns 0 when the
        /// source file is missing or cannot be opened, the dialog is cancelled, or an exception
        /// occurs, and 1 otherwise, including when no article could be loaded. The incoming
        /// strDatei value is replaced by the dialog's choice.
        /// </summary>
        public int schreibeFilterToXML(string strDateiname, string strDatei, string strIniDatei)
        {
            int iRet = 1;

            AI_WaitForm myWF = null;
            try
            {
                if (!System.IO.File.Exists(strDateiname))
                {
                    MessageBox.Show(DBCode.DBGetText(114, 1, 1, strDateiname));						
                    return 0;
                }

                LeseIni(strIniDatei);

                DBDatei myDBDatei = new DBDatei();
                // Opened in shared mode.
                if (myDBDatei.OpenDatei(strDateiname, DBDatei.SHARED, false, false) != DBCode.__r4success)
                {
                    return 0;
                }
                

                // Starts at the first record; recCount gives the progress-bar total.
                myDBDatei.HISTop();
                int iTotRecs = myDBDatei.recCount();
                int i = 1;


                myWF = new AI_WaitForm("XML-Export", iTotRecs, 1);
                myWF.TitelText = string.Format("ZENMEVEL-Export / {0}", DBCode.DBGetText(114, 1, 10));
                string strInfo = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    strInfo = string.Format("{0}\r\n{1}", strInfo, DBCode.GetSCHUH());
                }
                myWF.InfoText = strInfo;
                myWF.Show();

                List<SyroTix> myZenmevelArtikeldaten = new List<SyroTix>();

                while (!myDBDatei.eof())
                {
                    // Cancelling only leaves the loop; articles collected so far are still offered
                    // for saving below.
                    if (myWF.Cancelled)
                        break;

                    SyroTix MyZenmevelArtikeldaten = new SyroTix();
                    // An article that getArtikelDaten cannot load is left out, but the progress
                    // counter still advances for it.
                    if (getArtikelDaten(myDBDatei.GetStr("IARTNR").ToString(), ref MyZenmevelArtikeldaten) > 0)
                    {
                        myZenmevelArtikeldaten.Add(MyZenmevelArtikeldaten);
                    }
                    ((Control)myWF).Text = string.Format("{0} / {1} ", i++, iTotRecs);
                    myWF.stepIt();
                    myDBDatei.HISSkip();
                }
                myDBDatei.close();

                // When no article was collected, no dialog appears and the method returns 1
                // without writing a file.
                if (myZenmevelArtikeldaten.Count > 0)
                {
                    MelteRa mZenmevelXMLArtikel = new MelteRa();
                    DateTime aktZeit = DateTime.Now;
                    // "d" and "T" give the short date and long time in the current culture, so the
                    // header text varies with regional settings.
                    string strdatum = string.Format("{0:d}", aktZeit);
                    string strTime = string.Format("{0:T}", aktZeit);
                    mZenmevelXMLArtikel.Datum = strdatum;
                    mZenmevelXMLArtikel.Zeit = strTime;
                    // The list is copied into the array property because that is what the
                    // serializer writes as the article elements.
                    mZenmevelXMLArtikel.Artikeldaten = new SyroTix[myZenmevelArtikeldaten.Count];

                    for (int index = 0; index < myZenmevelArtikeldaten.Count; index++)
                    {
                        mZenmevelXMLArtikel.Artikeldaten[index] = myZenmevelArtikeldaten[index];
                    }

                    SaveFileDialog saveDialog;
                    saveDialog = new SaveFileDialog();
                    saveDialog.Filter =
                        "xml  (*.xml)|*.xml|" +
                        "alle Dateien (*.*)|*.*";
                    saveDialog.FilterIndex = 1;
                    saveDialog.RestoreDirectory = true;
                    saveDialog.ShowDialog();
                    // An empty FileName means the dialog was cancelled.
                    if (saveDialog.FileName == string.Empty)
                        return 0;
                    strDatei = saveDialog.FileName;
                    saveDialog.Dispose();


                    // erst mal alte Datei löschen wenn vorhanden
                    if (System.IO.File.Exists(strDatei))
                    {
                        System.IO.File.Delete(strDatei);
                    }


                    // Any write failure throws into the catch below and yields 0.
                    SchreibeXMLDatei(strDatei, ref mZenmevelXMLArtikel);
                }

            }
            catch
            {
                // Any exception in the export, including ini parsing, record access or XML
                // writing, ends up here as return value 0.
                iRet = 0;
            }
            finally
            {
                // Runs on every exit after the wait form exists, including the early returns.
                if (myWF != null)
                {
                    myWF.Close();
                    myWF.Dispose();
                }
            }
            return iRet;
        }

 
        /// <summary>
        /// Fills Artikeldaten for one internal article number and returns 1; when the article cannot
        /// be loaded, the object stays unfilled and 0 is returned.
        /// </summary>
        public int getArtikelDaten(string strIArtNr, ref SyroTix Artikeldaten)
        {
            int iRet = 1;

            // A fresh AI_Artikel per call; it is disposed only on the success path below.
            AI_Artikel act = new AI_Artikel();

            if (act.loadWithIArtNr(strIArtNr))
            {
                Artikeldaten.IArtNr = strIArtNr;
                Artikeldaten.Artikelnummer = AI_Einstellungen.ArtikelMitMaske(act.getArtikel_Nr());
                // The picture flag is exported as the text "1" or "0".
                Artikeldaten.Bild = (act.getBild()) ? "1" : "0";
                Artikeldaten.FabrikArtikelNr = act.getLiefNr().TrimEnd();
                Artikeldaten.Fabrikbezeichnung = act.getBezeich().TrimEnd();
                Artikeldaten.WarengruppenNr = act.getWarGrp().TrimEnd();
                Artikeldaten.WarengruppenText = act.getWarGrpBez().TrimEnd();
                Artikeldaten.EASWarengruppenNr = act.getEASWarGrp().TrimEnd();
                Artikeldaten.HerstellerNr = act.getLieferant().TrimEnd();
                Artikeldaten.LieferantNr = act.getBezugNr().TrimEnd();
                // The manufacturer is looked up by the number from getLieferant, the supplier by
                // the number from getBezugNr; when an object is not found, its three fields become
                // empty strings so the XML elements are still filled.
                MiroRo.Basisdaten.AI_Lieferant HerstellerObj = MiroRo.Basisdaten.AI_Lieferant.getObject(Artikeldaten.HerstellerNr);
                if(HerstellerObj != null)
                {
                    Artikeldaten.HerstellerILN = HerstellerObj.getILN().TrimEnd();
                    Artikeldaten.HerstellerName = HerstellerObj.getName1().TrimEnd();
                    Artikeldaten.HerstellerHDSNr = HerstellerObj.getHDSNr().TrimEnd();
                }
                else{
                    Artikeldaten.HerstellerILN = "";
                    Artikeldaten.HerstellerName = "";
                    Artikeldaten.HerstellerHDSNr = "";
                }

                // A blank supplier number skips the lookup entirely.
                if (Artikeldaten.LieferantNr.Trim().Length>0)
                {
                    MiroRo.Basisdaten.AI_Lieferant LieferantObj = MiroRo.Basisdaten.AI_Lieferant.getObject(Artikeldaten.LieferantNr);
                    if (LieferantObj != null)
                    {
                        Artikeldaten.LieferantILN = LieferantObj.getILN().TrimEnd();
                        Artikeldaten.LieferantName = LieferantObj.getName1().TrimEnd();
                        Artikeldaten.LieferantHDSNr = LieferantObj.getHDSNr().TrimEnd();
                    }
                    else
                    {
                        Artikeldaten.LieferantILN = "";
                        Artikeldaten.LieferantName = "";
                        Artikeldaten.LieferantHDSNr = "";
                    }
                }
                else
                {
                    Artikeldaten.LieferantILN = "";
                    Artikeldaten.LieferantName = "";
                    Artikeldaten.LieferantHDSNr = "";
                }
                Artikeldaten.FarbNr = act.getFarbe().ToString().TrimEnd();
                Artikeldaten.FarbText = act.getFarbeBez().TrimEnd();
                Artikeldaten.FarbBezeichnung = act.getFarbTxt().TrimEnd();
                // Free-text descriptions are cut to 30 characters; a 35-character colour text
                // keeps its first 30. Material, Weite and Form get the same limit below.
                if (Artikeldaten.FarbBezeichnung.Length > 30)
                {
                    Artikeldaten.FarbBezeichnung = Artikeldaten.FarbBezeichnung.Substring(0, 30);
                }
                Artikeldaten.MaterialNr = act.getMaterial().ToString().TrimEnd();
                Artikeldaten.MaterialText = act.getMaterialBez().TrimEnd();
                Artikeldaten.MaterialBezeichnung = act.getMaterialTxt().TrimEnd();
                if (Artikeldaten.MaterialBezeichnung.Length > 30)
                {
                    Artikeldaten.MaterialBezeichnung = Artikeldaten.MaterialBezeichnung.Substring(0, 30);
                }
                Artikeldaten.WeiteNr = act.getWeite().ToString().TrimEnd();
                Artikeldaten.WeiteText = act.getWeiteBez().TrimEnd();
                Artikeldaten.WeiteBezeichnung = act.getWeiteTxt().TrimEnd();
                if (Artikeldaten.WeiteBezeichnung.Length > 30)
                {
                    Artikeldaten.WeiteBezeichnung = Artikeldaten.WeiteBezeichnung.Substring(0, 30);
                }
                Artikeldaten.FormNr = act.getForm().ToString().TrimEnd();
                Artikeldaten.FormText = act.getFormBez().TrimEnd();
                Artikeldaten.FormBezeichnung = act.getFormTxt().TrimEnd();
                if (Artikeldaten.FormBezeichnung.Length > 30)
                {
                    Artikeldaten.FormBezeichnung = Artikeldaten.FormBezeichnung.Substring(0, 30);
                }
                Artikeldaten.AbwEtiNr = act.getAbwEti().ToString().TrimEnd();
                Artikeldaten.AbwEtiText = act.getAbwEtiBez().TrimEnd();
                Artikeldaten.Artikelart = act.getArt().ToString().TrimEnd();

                // "0" means the article has no label type of its own, so the label type of its
                // article type is used. AbwEtiText is replaced only when that label type is found;
                // otherwise it keeps the text from getAbwEtiBez.
                if (Artikeldaten.AbwEtiNr == "0")
                {
                    // als default den Etikettentext der Artikelart holen
                    MiroRo.Basisdaten.AI_ArtikelArt ArtikelArtObj = MiroRo.Basisdaten.AI_ArtikelArt.getObject(act.getArt());
                    if (ArtikelArtObj != null)
                    {
                        Artikeldaten.AbwEtiNr = ArtikelArtObj.getEtArt().ToString().TrimEnd();
                        MiroRo.Basisdaten.AI_EtikettArt EArtObj = MiroRo.Basisdaten.AI_EtikettArt.getObject(ArtikelArtObj.getEtArt());
                        if (EArtObj != null)
                        {
                            Artikeldaten.AbwEtiText = EArtObj.getText().ToString().TrimEnd();
                        }
                    }
                }

                Artikeldaten.SaisonNr = act.getSaison().ToString().TrimEnd();
                Artikeldaten.SaisonText = act.getSaisonBez().TrimEnd();
                Artikeldaten.KatalogNr = act.getKatNr().TrimEnd();
                Artikeldaten.Zusatztext = act.getZusText().TrimEnd();
                // The signal numbering is shifted: XML Signal1 comes from KennNr, Signal2 from
                // getSignal1, Signal3 from getSignal2 and Signal4 from getSignal3.
                Artikeldaten.Signal1 = act.getKennNr().TrimEnd();
                Artikeldaten.Signal1Text = act.getKennNrBez().TrimEnd();

                Artikeldaten.Signal2 = act.getSignal1().TrimEnd();
                Artikeldaten.Signal2Text = act.getSignal1Bez().TrimEnd();

                Artikeldaten.Signal3 = act.getSignal2().TrimEnd();
                Artikeldaten.Signal3Text = act.getSignal2Bez().TrimEnd();

                Artikeldaten.Signal4 = act.getSignal3().TrimEnd();
                Artikeldaten.Signal4Text = act.getSignal3Bez().TrimEnd();

                // May be null; the size text is then simply not set for the price rows.
                MiroRo.Basisdaten.AI_Groessen mGroessen = MiroRo.Basisdaten.AI_Groessen.getObject(act.getGroess());

                Artikeldaten.VKPreise = new AI_ZenmevelArtikelVKPreise();
                List<AI_ZenmevelArtikelVKPreis> myZenmevelArtikelVKPreise = new List<AI_ZenmevelArtikelVKPreis>();

                uint iGrVon = act.getGrVon();
                uint iGrBis = act.getGrBis();
                string strWaehrung;
                double[] douVK = null;

                string strBarcode = "";
                int iCnter = 0;
                string[] sEAN_Codes = act.getEAN_Codes();
                bool bEANVorhanden = false;
                // EAN codes are used only when their count equals the number of sizes in the
                // article's range. With GrVon 3 and GrBis 7 there must be exactly 5 codes, and
                // they are handed out in order to sizes 3 through 7 via iCnter.
                if (sEAN_Codes.Length == (iGrBis - iGrVon + 1))
                {
                    bEANVorhanden = true;
                }

                // Size indexes run from 1 to m_iMaxGroesse, and only those inside GrVon..GrBis
                // produce a price row; sizes in the range above m_iMaxGroesse are not exported.
                for (int index = 1; index <= m_iMaxGroesse; index++)
                {
                    AI_ZenmevelArtikelVKPreis myZenmevelArtikelVKPreis = new AI_ZenmevelArtikelVKPreis();
                    
                    if (index >= iGrVon && index <= iGrBis)
                    {
                        // This call supplies the three VK prices in douVK; its currency output is
                        // overwritten by getAktivPreis on the next line, so the exported currency
                        // is the one of the active price.
                        act.getVkPreise(m_strFiliale_Katalog, index, out strWaehrung, out douVK);
                        // "0.00" always gives two decimals, with the current culture's decimal
                        // separator.
                        myZenmevelArtikelVKPreis.VKPreis = string.Format("{0:0.00}", act.getAktivPreis(m_strFiliale_Katalog, index, out strWaehrung));
                        myZenmevelArtikelVKPreis.VK1Preis = string.Format("{0:0.00}", douVK[0]);
                        myZenmevelArtikelVKPreis.VK2Preis = string.Format("{0:0.00}", douVK[1]);
                        myZenmevelArtikelVKPreis.VK3Preis = string.Format("{0:0.00}", douVK[2]);

                        // The barcode is the internal number, the size index as two digits, then
                        // the check value from berechPruefSumme as two digits; IArtNr "12345" with
                        // size 4 and a check value of 7 gives "1234504" and then "123450407".
                        strBarcode = string.Format("{0}{1:D02}", strIArtNr, index);
                        myZenmevelArtikelVKPreis.Barcode = string.Format("{0}{1:D02}", strBarcode, GlobaleFunktionen.berechPruefSumme(strBarcode));

                        if (bEANVorhanden)
                        {
                            myZenmevelArtikelVKPreis.EAN = sEAN_Codes[iCnter].TrimEnd();
                        }
                        else
                        {
                            myZenmevelArtikelVKPreis.EAN = "";
                        }

                        myZenmevelArtikelVKPreis.GrIndex = index.ToString().TrimEnd();
                        // An empty currency from the price lookup falls back to the house currency
                        // from AI_Einstellungen.
                        if (strWaehrung == "")
                        {
                            strWaehrung = m_strHausWaehrung;
                        }
                        myZenmevelArtikelVKPreis.Waehrung = strWaehrung;
                        if(mGroessen != null)
                        {
                            myZenmevelArtikelVKPreis.Groesse = mGroessen.getGroesse(index).TrimEnd();
                        }
                        myZenmevelArtikelVKPreise.Add(myZenmevelArtikelVKPreis);
                        // Advanced only for sizes in the range, so it stays aligned with the EAN
                        // array order.
                        iCnter++;
                    }
                }
                // Every size row collected above is copied into the serialized array.
                Artikeldaten.VKPreise.VKPreis = new AI_ZenmevelArtikelVKPreis[myZenmevelArtikelVKPreise.Count];
                for (int index = 0; index < myZenmevelArtikelVKPreise.Count; index++)
                {
                    Artikeldaten.VKPreise.VKPreis[index] = myZenmevelArtikelVKPreise[index];
                }
                act.Dispose();
            }
            else
                iRet = 0;

            return iRet;
        }

        /// <summary>
        /// Reads a MelteRa back from an XML file. Returns null when the reader reports that the
        /// content does not fit the type, or when the file is not found, in which case a message is
        /// shown; any other exception goes to the caller.
        /// </summary>
        public MelteRa getZenmevelXMLArtikel(string strXMLDatei)
        {
            try
            {
                XmlSerializer mySer = new XmlSerializer(typeof(MelteRa));
                XmlTextReader myReader = new XmlTextReader(strXMLDatei);
                // With no resolver, external resources referenced by the document are not fetched.
                myReader.XmlResolver = null;
                if (mySer.CanDeserialize(myReader))
                {
                    return ((MelteRa)mySer.Deserialize(myReader));
                }
            }
            catch (FileNotFoundException)
            {
                MessageBox.Show(DBCode.DBGetText(114, 1, 2, strXMLDatei));
            }
            return null;
        }

        /// <summary>
        /// Serializes the MelteRa into strDatei with one tab per nesting level. A null encoding
        /// makes XmlTextWriter write UTF-8 and leave the encoding attribute out of the declaration.
        /// It returns 1 when the write completes; any failure throws to the caller.
        /// </summary>
        private int SchreibeXMLDatei(string strDatei, ref MelteRa ZenmevelXMLArtikel)
        {
            int myRet = 1;
            XmlSerializer myWritter = new XmlSerializer(typeof(MelteRa));
            XmlTextWriter myTextWriter = new XmlTextWriter(strDatei, null);
            myTextWriter.Indentation = 1;
            myTextWriter.IndentChar = '\t';
            myTextWriter.Formatting = Formatting.Indented;
            myWritter.Serialize(myTextWriter, ZenmevelXMLArtikel);
            myTextWriter.Close();

            return myRet;
        }

        /// <summary>
        /// Total export of all non-deleted ARTIKEL records, limited to m_strSaisonsToExport when
        /// that list is set. It writes HisTotal.xml into the GetSCHUH directory and uploads it.
        /// Returns 0 on open failure, cancel or exception, else 1, even when the FTP step fails.
        /// </summary>
        public int schreibeGesamteArtikelToXML(string strIniDatei)
        {
            int iRet = 1;
            m_bTotal = true;
            bool bGotErrorWhileWrite = false;

            // Taken before any record is read; it becomes the next delta's lower bound only if the
            // upload succeeds.
            m_dtTimeStampStart = System.DateTime.Now;
            DBCode.Write_Prot(string.Format("Gesamtendatenexport über alle Artikel per XML wurde gestartet", ""));

            AI_WaitForm myWF = null;

            List<SyroTix> myZenmevelArtikeldaten = new List<SyroTix>();
            
            // Counts only articles that getArtikelDaten loaded; the finally block logs it.
            Int64 iAnzGeschr = 0;

            try
            {
                LeseIni(strIniDatei);

                DBDatei myArtikel = new DBDatei();
                // An early return here still runs the finally block, which logs a normal
                // completion with count 0 because no error flag was set.
                if ((myArtikel.OpenDatei("ARTIKEL") != DBCode.__r4success) ||
                    (myArtikel.select("IARTNR") != DBCode.__r4success))
                {
                    return 0;
                }

                myArtikel.HISTop();
                int iTotRecs = myArtikel.recCount();
                int i = 1;

                myWF = new AI_WaitForm("XML-Export", iTotRecs, 1);
                myWF.TitelText = string.Format("ZENMEVEL-Export / {0}", DBCode.DBGetText(114, 1, 4));
                string strInfo = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    strInfo = string.Format("{0}\r\n{1}", strInfo, DBCode.GetSCHUH());
                }
                myWF.InfoText = strInfo;
                myWF.Show();

                bool bFind = false;
                int iSaison = 0;
                String[] split = null;
                // "3,5,,7" splits into four entries; the empty one is skipped in the loop below,
                // and an article with SAISON 5 is kept. A non-numeric entry makes Convert.ToInt32
                // throw, which aborts the export through the catch.
                if (m_strSaisonsToExport.Trim().Length > 0)
                {
                    split = m_strSaisonsToExport.Split(new Char[] { ',' });
                }
                while (!myArtikel.eof())
                {
                    // The flag suppresses the completion log in finally; nothing is written or
                    // uploaded.
                    if (myWF.Cancelled)
                    {
                        DBCode.Write_Prot(string.Format("Gesamtendatenexport ueber alle Artikel wurde abgebrochen!", ""));
                        bGotErrorWhileWrite = true;
                        return 0;
                    }

                    // Deleted records are skipped without stepping the progress bar.
                    if (myArtikel.deleted())
                    {
                        myArtikel.HISSkip();
                        continue;
                    }

                    // With no season list, every record passes; otherwise a record passes only if
                    // its SAISON matches one listed number.
                    bFind = (split == null);
                    iSaison = myArtikel.GetInt("SAISON");
                    foreach (String Saison in split ?? new String[0])
                    {
                        if (Saison.Trim().Length == 0)
                            continue;
                        if (iSaison == Convert.ToInt32(Saison))
                        {
                            bFind = true;
                            break;
                        }
                    }
                    if (bFind == false)
                    {
                        myArtikel.HISSkip();
                        continue;
                    }

                    SyroTix MyZenmevelArtikeldaten = new SyroTix();
                    if (getArtikelDaten(myArtikel.GetStr("IARTNR").ToString(), ref MyZenmevelArtikeldaten) > 0)
                    {
                        iAnzGeschr++;
                        myZenmevelArtikeldaten.Add(MyZenmevelArtikeldaten);
                    }

                    ((Control)myWF).Text = string.Format("{0} / {1} ", i++, iTotRecs);
                    myWF.stepIt();
                    myArtikel.HISSkip();
                }
                myArtikel.close();
                if (myZenmevelArtikeldaten.Count > 0)
                {
                    MelteRa myZenmevelXMLArtikel = new MelteRa();
                    DateTime aktZeit = DateTime.Now;
                    string strdatum = string.Format("{0:d}", aktZeit);
                    string strTime = string.Format("{0:T}", aktZeit);
                    myZenmevelXMLArtikel.Datum = strdatum;
                    myZenmevelXMLArtikel.Zeit = strTime;
                    myZenmevelXMLArtikel.Artikeldaten = new SyroTix[myZenmevelArtikeldaten.Count];
                    for (int index = 0; index < myZenmevelArtikeldaten.Count; index++)
                    {
                        myZenmevelXMLArtikel.Artikeldaten[index] = myZenmevelArtikeldaten[index];
                    }
                    String strXMLDatei = "";

                    // m_bTotal was set to true at the start of this method, so this branch picks
                    // HisTotal.xml.
                    if( m_bTotal )
                    {
                        strXMLDatei = DBCode.GetSCHUH() + "HisTotal.xml";
                    }
                    else
                    {
                        strXMLDatei = DBCode.GetSCHUH() + "HisDelta.xml";

                    }

                    // The XML file is written to the GetSCHUH directory, from which the upload
                    // reads it.
                    if( System.IO.File.Exists(strXMLDatei) )
                    {

                        System.IO.File.Delete(strXMLDatei);
                    }
                            
                    // The local file is written before any FTP step, so it stays in place even
                    // when the upload fails.
                    SchreibeXMLDatei(strXMLDatei, ref myZenmevelXMLArtikel);

                    // jetzt auf FTP schicken
                    if( StartFTP(strIniDatei) == 1 )
                    {
                        // The upload runs only after StartFTP has placed the remote marker file;
                        // EndeFTP then removes the marker whatever the upload returned.
                        int iFtpRet = SchreibeFTP_XML();
                        EndeFTP();

                        if( iFtpRet == 1 )
                        {
                            // The timestamp advances only after a successful upload, so a failed
                            // upload leaves the next delta covering the same changes again.
                            SchreibeIni(strIniDatei);
                        }
                    }
                }

            }
            catch
            {
                // Logs the failure and sets the flag so finally does not also log a normal
                // completion.
                DBCode.Write_Prot(string.Format("Gesamtendatenexport ueber alle Artikel wurde mit einem Fehler beendet", ""));
                bGotErrorWhileWrite = true;

                iRet = 0;
            }
            finally
            {
                if (!bGotErrorWhileWrite)
                {
                    DBCode.Write_Prot(string.Format("Gesamtendatenexport ueber alle Artikel per XML wurde beendet (Anzahl: {0})", iAnzGeschr));
                }
                if (myWF != null)
                {
                    myWF.Close();
                    myWF.Dispose();
                }
            }


            return iRet;
        }

        /// <summary>
        /// Delta export: collects the internal numbers of every ARTIKEL, PREISGRP and EAN_CODE
        /// record whose AZ value is at or after m_ulTimeStamp, exports those articles to
        /// HisDelta.xml in the GetSCHUH directory and uploads it. Unlike the total export, no
        /// deleted-record or season filter is applied. The return values match
        /// schreibeGesamteArtikelToXML.
        /// </summary>
        public int schreibeGeaenderteArtikelToXML(string strIniDatei)
        {
            int iRet = 1;
            m_bTotal = false;
            Int64 iAnzGeschr = 0;
            bool bGotErrorWhileWrite = false;

            m_dtTimeStampStart = System.DateTime.Now;
            DBCode.Write_Prot(string.Format("Delta-Export per XML wurde gestartet", ""));

            AI_WaitForm myWF = null;
            try
            {
                LeseIni(strIniDatei);

                DBDatei myArtikel = new DBDatei();
                DBDatei myPreisGrp = new DBDatei();
                DBDatei myEAN = new DBDatei();

                // Used as a set of internal numbers, so an article changed in several tables is
                // exported once.
                Dictionary<string, string> relArtikel = new Dictionary<string, string>();

                // Any table that fails to open or select ends the run with 0; the finally block
                // then logs completion with count 0.
                if ((myArtikel.OpenDatei("ARTIKEL") != DBCode.__r4success) ||
                    (myArtikel.select("IARTNR") != DBCode.__r4success))
                {
                    return 0;
                }

                if ((myPreisGrp.OpenDatei("PREISGRP") != DBCode.__r4success) ||
                    (myPreisGrp.select("PREISGRP") != DBCode.__r4success))
                {
                    return 0;
                }
                if ((myEAN.OpenDatei("EAN_CODE") != DBCode.__r4success) ||
                    (myEAN.select("EAN_IART") != DBCode.__r4success))
                {
                    return 0;
                }

                myArtikel.HISTop();
                myEAN.HISTop();
                myPreisGrp.HISTop();
                while (!myArtikel.eof())
                {
                    // The comparison is inclusive, so a record stamped exactly at the stored
                    // timestamp is exported again.
                    if (myArtikel.GetAZ() >= m_ulTimeStamp)
                    {
                        string ss = myArtikel.GetTrim("IARTNR");
                        if (!relArtikel.ContainsKey(ss))
                        {
                            relArtikel.Add(ss, ss);
                        }
                    }
                    myArtikel.HISSkip();
                }

                while (!myPreisGrp.eof())
                {
                    if (myPreisGrp.GetAZ() >= m_ulTimeStamp)
                    {
                        string ss = myPreisGrp.GetTrim("IARTNR");
                        if (!relArtikel.ContainsKey(ss))
                        {
                            relArtikel.Add(ss, ss);
                        }
                    }
                    myPreisGrp.HISSkip();
                }
                while (!myEAN.eof())
                {
                    if (myEAN.GetAZ() >= m_ulTimeStamp)
                    {
                        string ss = myEAN.GetTrim("IARTNR");
                        if (!relArtikel.ContainsKey(ss))
                        {
                            relArtikel.Add(ss, ss);
                        }
                    }
                    myEAN.HISSkip();
                }

                myArtikel.close();
                myPreisGrp.close();
                myEAN.close();

                // The progress total is the number of distinct articles collected, not the number
                // of table records.
                int iTotRecs = relArtikel.Count;
                int i = 1;

                myWF = new AI_WaitForm("XML-Export", iTotRecs, 1);
                myWF.TitelText = string.Format("ZENMEVEL-Export / {0}", DBCode.DBGetText(114, 1, 3));
                string strInfo = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
                if (DBCode.GetSCHUH().StartsWith(@"\\"))
                {
                    strInfo = string.Format("{0}\r\n{1}", strInfo, DBCode.GetSCHUH());
                }
                myWF.InfoText = strInfo;
                myWF.Show();

                List<SyroTix> myZenmevelArtikeldaten = new List<SyroTix>();

                foreach (string sIArtNr in relArtikel.Keys)
                {
                    if (myWF.Cancelled)
                    {
                        DBCode.Write_Prot(string.Format("Delta-Export per XML wurde abgebrochen!", ""));
                        bGotErrorWhileWrite = true;
                        return 0;
                    }

                    SyroTix MyZenmevelArtikeldaten = new SyroTix();
                    if (getArtikelDaten(sIArtNr, ref MyZenmevelArtikeldaten) > 0)
                    {
                        iAnzGeschr++;
                        myZenmevelArtikeldaten.Add(MyZenmevelArtikeldaten);
                    }
                    ((Control)myWF).Text = string.Format("{0} / {1} ", i++, iTotRecs);
                    myWF.stepIt();
                }
                if (myZenmevelArtikeldaten.Count > 0)
                {
                    MelteRa myZenmevelXMLArtikel = new MelteRa();
                    DateTime aktZeit = DateTime.Now;
                    string strdatum = string.Format("{0:d}", aktZeit);
                    string strTime = string.Format("{0:T}", aktZeit);
                    myZenmevelXMLArtikel.Datum = strdatum;
                    myZenmevelXMLArtikel.Zeit = strTime;
                    myZenmevelXMLArtikel.Artikeldaten = new SyroTix[myZenmevelArtikeldaten.Count];
                    // This loop runs to relArtikel.Count, while the target array has
                    // myZenmevelArtikeldaten.Count entries. The two counts are equal only while
                    // getArtikelDaten returns a positive value for every key.
                    for (int index = 0; index < relArtikel.Count; index++)
                    {
                        myZenmevelXMLArtikel.Artikeldaten[index] = myZenmevelArtikeldaten[index];
                    }

                    String strXMLDatei = "";

                    // m_bTotal was set to false at the start of this method, so this branch picks
                    // HisDelta.xml.
                    if( m_bTotal )
                    {
                        strXMLDatei = DBCode.GetSCHUH() + "HisTotal.xml";
                    }
                    else
                    {
                        strXMLDatei = DBCode.GetSCHUH() + "HisDelta.xml";

                    }

                    if( System.IO.File.Exists(strXMLDatei) )
                    {

                        System.IO.File.Delete(strXMLDatei);
                    }
                            
                    // Written before the FTP step, as in the total export.
                    SchreibeXMLDatei(strXMLDatei, ref myZenmevelXMLArtikel);

                    // jetzt auf FTP schicken
                    if( StartFTP(strIniDatei) == 1 )
                    {
                        int iFtpRet = SchreibeFTP_XML();
                        EndeFTP();

                        if( iFtpRet == 1 )
                        {
                            // Advances the timestamp only after a successful upload of the delta
                            // file.
                            SchreibeIni(strIniDatei);
                        }
                    }
                }

            }
            catch
            {
                // Logs the failure and sets the flag so finally does not also log a normal
                // completion.
                DBCode.Write_Prot(string.Format("Delta-Export per XML wurde mit einem Fehler beendet", ""));
                bGotErrorWhileWrite = true;

                iRet = 0;
            }
            finally
            {
                if (!bGotErrorWhileWrite)
                {
                    DBCode.Write_Prot(string.Format("Delta-Export per XML wurde beendet (Anzahl: {0})", iAnzGeschr));
                }
                if (myWF != null)
                {
                    myWF.Close();
                    myWF.Dispose();
                }
            }
            return iRet;

        }

        /// <summary>
        /// Uploads the local HisTotal.xml or HisDelta.xml from the GetSCHUH directory under the
        /// same name into the data directory, while showing a wait window. Returns 1 when Connect
        /// succeeds and 0 otherwise; exceptions still propagate after the window is closed.
        /// </summary>
        private int SchreibeFTP_XML()
        {
            int iRet = -1;
            AI_Waiter ajetztWaiter = new AI_Waiter();
            ajetztWaiter.TitelText = string.Format("ZENMEVEL-Export / {0}", DBCode.DBGetText(114, 1, 6));
            string strInfo = DBCode.DBGetText(114, 1, 5, "???", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
            if (DBCode.GetSCHUH().StartsWith(@"\\"))
            {
                strInfo = string.Format("{0}\r\n{1}", strInfo, DBCode.GetSCHUH());
            }
            ajetztWaiter.InfoText = strInfo;
            try 
            {
                string strFile;
                string strLocalPath;
                if (m_bTotal)
                {
                    strLocalPath = strFile = "HisTotal.xml";
                }
                else
                {
                    strLocalPath = strFile = "HisDelta.xml";
                }

                string strVerzeichnis;
                // A base directory "shop" and data directory "data" give "shop/data"; with a blank
                // base directory, only the data directory is used.
                if (m_strFTPVerzeichnis.Trim().Length > 0)
                {
                    strVerzeichnis = m_strFTPVerzeichnis + "/" + m_strFTPDatenVerzeichnis;
                }
                else
                {
                    strVerzeichnis = m_strFTPDatenVerzeichnis;
                }

                ajetztWaiter.BeginWait();

                // Error message display follows auto mode, as in StartFTP and EndeFTP.
                MiroRo.AI_FTP.AI_FTPArt iFTPArt = (MiroRo.AI_FTP.AI_FTPArt)m_iFTPArt;
                MiroRo.AI_FTP.setShowErrorMsg(!m_bAutoModus);
                iRet = MiroRo.AI_FTP.Connect(DBCode.GetSCHUH() + strLocalPath, strFile, m_strFTPServer,
                   m_strFTPBenutzer, m_strFTPPasswort, strVerzeichnis,
                   m_iPort, m_bPassiv, true, false, MiroRo.AI_FTP.getProtokoll(iFTPArt),
                   MiroRo.AI_FTP.getFtpSecure(iFTPArt), m_iFTPTimeout, m_strFTPFingerprint, false, "") ? 1 : 0;
            }

            finally 
            {
                // Errors from closing the wait window are swallowed so they cannot replace an
                // exception from the upload.
                try
                {
                    ajetztWaiter.EndWait();
                }
                catch 
                {
                }
            }
            return iRet;
        }


        /// <summary>
        /// Creates a local upload.aktiv file holding the current time, tests the connection and
        /// uploads that marker into the base FTP directory. Returns 1 only when both the test and
        /// the marker upload succeed; otherwise the callers skip the data upload and EndeFTP.
        /// </summary>
        private int StartFTP(string strIniDatei)
        {
            // erst einmal vorher schreiben dass FTP aktiv ist
            string strLocalPath;
            string strFile;
            strLocalPath = strFile = "upload.aktiv";
            // Any previous marker is deleted first so the file holds only this run's time text.
            if (System.IO.File.Exists(DBCode.GetSCHUH() + strLocalPath))
            {
                System.IO.File.Delete(DBCode.GetSCHUH() + strLocalPath);
            }
            using (FileStream fs = System.IO.File.Create(DBCode.GetSCHUH() + strLocalPath, 1024))
            {
                Byte[] info = new UTF8Encoding(true).GetBytes(System.DateTime.Now.ToString());
                fs.Write(info, 0, info.Length);
            }

            MiroRo.AI_FTP.AI_FTPArt iFTPArt = (MiroRo.AI_FTP.AI_FTPArt)m_iFTPArt;
            
            // erstmal testverbindung aufbauen 
            bool bTestRetSecurity = false;
            MiroRo.AI_FTP.setShowErrorMsg(!m_bAutoModus);
            // The test is run with setGiveUpSecurity(false).
            MiroRo.AI_FTP.setGiveUpSecurity(false);
            if( MiroRo.AI_FTP.TestConnection(m_strFTPServer, m_strFTPBenutzer,
               m_strFTPPasswort, m_iPort, m_bPassiv, MiroRo.AI_FTP.getProtokoll(iFTPArt),
               MiroRo.AI_FTP.getFtpSecure(iFTPArt), ref m_strFTPFingerprint, ref bTestRetSecurity, m_iFTPTimeout, "") )
            {
                // TestConnection reports through bTestRetSecurity that the fingerprint passed by
                // ref changed; only then is it written to the ini.
                if( bTestRetSecurity )
                {
                    schreibeINI_FTPFingerprint( strIniDatei );
                }

                // The marker goes to m_strFTPVerzeichnis without the data subdirectory, while
                // SchreibeFTP_XML uploads the XML into the data subdirectory.
                if (!MiroRo.AI_FTP.Connect(DBCode.GetSCHUH() + strLocalPath, strFile, m_strFTPServer,
                   m_strFTPBenutzer, m_strFTPPasswort, m_strFTPVerzeichnis,
                   m_iPort, m_bPassiv, true, false, MiroRo.AI_FTP.getProtokoll(iFTPArt),
                   MiroRo.AI_FTP.getFtpSecure(iFTPArt), m_iFTPTimeout, m_strFTPFingerprint, false, ""))
                {
                    return 0;
                }
                return 1;
            }
            
            return 0;
        }

        /// <summary>
        /// Deletes the remote upload.aktiv marker from the base FTP directory and returns 1 on
        /// success, 0 otherwise; both callers ignore this result and decide the timestamp update
        /// only on the upload result.
        /// </summary>
        private int EndeFTP()
        {
            string strUploadDatei = "upload.aktiv";

            MiroRo.AI_FTP.AI_FTPArt iFTPArt = (MiroRo.AI_FTP.AI_FTPArt)m_iFTPArt;
            MiroRo.AI_FTP.setShowErrorMsg(!m_bAutoModus);
            if (!MiroRo.AI_FTP.LoescheDatei(strUploadDatei,
              m_strFTPServer, m_strFTPBenutzer, m_strFTPPasswort,
              m_strFTPVerzeichnis, m_iPort, m_bPassiv, MiroRo.AI_FTP.getProtokoll(iFTPArt),
              MiroRo.AI_FTP.getFtpSecure(iFTPArt), m_iFTPTimeout, m_strFTPFingerprint, ""))
            {
                return 0;
            }

            return 1;
        }

        /// <summary>
        /// Seconds from the reference moment built on the line below up to now in local time. A
        /// moment exactly one day after it gives 86400, or 90000 during daylight saving time.
        /// Convert.ToUInt32 rounds the double to the nearest whole number and throws
        /// OverflowException for a moment before the reference.
        /// </summary>
        private uint GetAZWert()
        {
            System.DateTime zeroTime = new System.DateTime(1992, 1, 1, 0, 0, 0);
            System.DateTime ajetztTime = DateTime.Now;

            TimeSpan difTime = ajetztTime - zeroTime;

            // bei Sommerzeit eine Stunde addieren
            uint iRet = Convert.ToUInt32(difTime.TotalSeconds);
            if (ajetztTime.IsDaylightSavingTime())
            {
                iRet += 3600;
            }
            return iRet;
        }
        /// <summary>
        /// Parses the 14-character stamp written by SchreibeIni into the same seconds value as
        /// GetAZWert(); any other length yields 0. Non-digit text throws FormatException, an
        /// impossible date such as month 13 throws ArgumentOutOfRangeException, and a moment before
        /// the reference throws OverflowException.
        /// </summary>
        private uint GetAZWert(String strDateTime)
        {
            // Format: yyyymmddhhmmss
            if (strDateTime.Length != 14)
            {
                return 0;
            }
            System.DateTime zeroTime = new System.DateTime(1992, 1, 1, 0, 0, 0);
            System.DateTime ajetztTime = new System.DateTime(
                            Convert.ToInt32(strDateTime.Substring(0,4))
                            ,Convert.ToInt32(strDateTime.Substring(4,2))
                            ,Convert.ToInt32(strDateTime.Substring(6,2))
                            ,Convert.ToInt32(strDateTime.Substring(8,2))
                            ,Convert.ToInt32(strDateTime.Substring(10,2))
                            ,Convert.ToInt32(strDateTime.Substring(12,2))
                            );

            TimeSpan difTime = ajetztTime - zeroTime;

            // bei Sommerzeit eine Stunde addieren
            uint iRet = Convert.ToUInt32(difTime.TotalSeconds);
            // Daylight saving is judged from the parsed moment itself, so a stamp taken in summer
            // gets the extra hour even when parsed in winter.
            if (ajetztTime.IsDaylightSavingTime())
            {
                iRet += 3600;
            }
            return iRet;
        }

    }
}
