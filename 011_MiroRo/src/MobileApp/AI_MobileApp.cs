/*
 * Answers requests from a mobile app against the local article, branch and sales data, and writes
 * back picture uploads and stock transfers. Each request handler takes the calling user and a
 * request object and fills an out response object. The user's app settings, loaded through the app
 * id for that user, decide which branches the article and sales views may show and how branch
 * names are labelled. The app version stored by setAppVersion decides whether prices and totals go
 * out as formatted strings or as rounded numbers, and which stock layout is used. Picture handling
 * ties together the picture folder, a cached copy under the database folder and an optional pool
 * directory.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using Newtonsoft.Json.Linq;

using TaldeVik;
using HISForm.Tools;
using HisCloudLib.MobileApp;
using MiroRo.Basisdaten;
using MiroRo.Artikel;
using MiroRo.Misc;
using MiroRo.AI_CloudConnector.AIIntern;
using MiroRo.BackOffice;
using MiroRo.Umlagern;

namespace MiroRo.MobileApp
{
    /// <summary>
    /// Static and stateless apart from the app version fields, which are shared by every request
    /// handled in the process, so one setAppVersion call changes the output format of all later
    /// answers.
    /// </summary>
    public static class AI_MobileApp
    {
        /// <summary>
        /// Raw version text as last passed to setAppVersion; only its part before the first dot is
        /// evaluated.
        /// </summary>
        private static string m_strAppVersion = "";
        /// <summary>
        /// Major app version that drives every branch on the response format: 1 means prices and
        /// totals are strings built by formatPreis and old-style stock arrays, anything above 1
        /// means rounded doubles, per-branch stock objects and related articles. Starts at 2 until
        /// setAppVersion parses something else.
        /// </summary>
        private static int m_iAppVersion = 2;
        public static void setAppVersion(string strAppVersion)
        {
            m_strAppVersion = strAppVersion;
            // The major number is the text before the first dot, so "1.4" gives 1 and "2.0.3"
            // gives 2. Without a dot, or with the dot in first position, the previous major number
            // stays in place.
            int idx = m_strAppVersion.IndexOf(".");
            if (idx > 0)
            {
                // TryParse writes 0 into the field when the prefix is not numeric, so "x.1" leaves
                // the major version at 0, which is treated like neither 1 nor above 1 in the
                // checks below.
                Int32.TryParse(m_strAppVersion.Substring(0, idx), out m_iAppVersion);
            }
        }

        /// <summary>
        /// Settings file for the mobile app interface, read for example by the monthly and yearly
        /// sales answers for the FilialeMitKurztext flag.
        /// </summary>
        public static string getIniDatei()
        {
            return Path.Combine(DBCode.GetUSER(), "HISPellenoRetailMobile.ini");
        }
        /// <summary>
        /// Returns the path of the log file for picture uploads, creating the Debug folder and its
        /// app subfolder on first use so that the logging calls in Bilderupload_setzeBild can write
        /// without checking directories.
        /// </summary>
        public static string getDebugDatei()
        {
            string strDir = Path.Combine(DBCode.GetSCHUH(), "Debug");
            if (!Directory.Exists(strDir))
            {
                Directory.CreateDirectory(strDir);
            }
            strDir = Path.Combine(strDir, "HISPellenoRetailMobile");
            if (!Directory.Exists(strDir))
            {
                Directory.CreateDirectory(strDir);
            }
            // One log file per calendar day, because the name carries the current date formatted
            // as yyyyMMdd.
            return Path.Combine(strDir, string.Format("HISPellenoRetailMobile_{0}.txt", DateTime.Now.ToString("yyyyMMdd")));
        }

        /// <summary>
        /// Builds the list of services the app may show, each with an enabled flag and a message
        /// shown when it is disabled. It always returns true; the availability is carried only
        /// inside the response.
        /// </summary>
        public static bool holeServices(string strUser, Anfrage_APPSTATUS oAnfrage, out Antwort_Anfrage_APPSTATUS oAntwort)
        {
            bool bSuccess = false;
            string strSprache = "";

            // Only "EN" in any letter case switches messages to English; an empty, missing or
            // other language code leaves strSprache empty and gives the German texts.
            if (oAnfrage.language != null && oAnfrage.language != string.Empty)
            {
                string sprache = oAnfrage.language.ToUpper();
                switch (sprache)
                {
                    case "EN":
                        strSprache = "EN";
                        break;
                }
            }

            // The display name starts as the user name and is replaced by the app settings note
            // further down when that note is not empty.
            oAntwort = new Antwort_Anfrage_APPSTATUS();
            oAntwort.displayname = strUser;
            bSuccess = true;
            
            // The version text is only filled when the executable exists in the program directory;
            // it combines the product version with build and the file's last write date formatted
            // dd.MM.yyyy.
            string strEXEnameFilialverbund = Path.Combine(DBCode.GetSCHUH(), "QuabeTra.exe");
            if (File.Exists(strEXEnameFilialverbund))
            {
                oAntwort.erpversion = string.Format("HIS::WIN {0} (build {1})", AI_InstallInfo.getProductVersionWithBuild(strEXEnameFilialverbund), new FileInfo(strEXEnameFilialverbund).LastWriteTime.ToString("dd.MM.yyyy"));
            }

            // The settings for this user's app id are loaded once here and reused for both branch
            // checks below.
            AI_MobileApp_AppSettings oAppSettings = new AI_MobileApp_AppSettings(AI_MobileApp_AppSettings.getAppId(strUser));
            if (oAppSettings.Notiz != string.Empty)
            {
                oAntwort.displayname = oAppSettings.Notiz;
            }

            string strMeldung = "";
            if (strSprache == "EN")
            {
                strMeldung = string.Format("Access denied! Function not activated for {0}.", strUser);
            }
            else
            {
                strMeldung = string.Format("Keine Berechtigung! Die Artikelabfrage ist für {0} nicht aktiviert.", strUser);
            }
            // The article service counts as enabled exactly when the branch filter for article
            // queries leaves at least one branch; the sales service below applies the same rule to
            // the sales filter.
            oAntwort.addService("ARTIKEL",
                                getFilialen_AppId_Artikel(oAppSettings).Count > 0,
                                strMeldung);
            if (strSprache == "EN")
            {
                strMeldung = string.Format("Access denied! Function not activated for {0}.", strUser);
            }
            else
            {
                strMeldung = string.Format("Keine Berechtigung! Die Umsatzanzeige ist für {0} nicht aktiviert.", strUser);
            }
            oAntwort.addService("UMSATZ",
                                getFilialen_AppId_Umsatz(oAppSettings).Count > 0,
                                strMeldung);

            // The upload state depends only on the global picture upload settings, not on the
            // user.
            AI_MobileApp_BilderuploadSettings oBilderuploadSettings = new AI_MobileApp_BilderuploadSettings();
            if (oAppSettings.Notiz != string.Empty)
            {
                oAntwort.displayname = oAppSettings.Notiz;
            }
            // Three outcomes for picture upload: no pool directory configured, a configured
            // directory that does not exist, or enabled with an empty message. Only the last one
            // sets the flag to true.
            if (oBilderuploadSettings.Bildpool == string.Empty)
            {
                if (strSprache == "EN")
                {
                    strMeldung = "Upload of photos is not activated in HIS::WIN! Please contact our hotline for activation / configuration of this function (e-mail hotline@vendor.example)";
                }
                else
                {
                    strMeldung = "Der Bilderupload ist in HIS::WIN nicht aktiviert! Bitte wenden Sie sich zur Aktivierung / Einrichtung der Funktion an unsere Hotline (E-Mail hotline@vendor.example)";
                }
                oAntwort.addService("BILDERUPLOAD", false, strMeldung);
            }
            else if (!Directory.Exists(oBilderuploadSettings.Bildpool))
            {
                if (strSprache == "EN")
                {
                    strMeldung = "Upload of photos is incorrectly configured in HIS::WIN! Please contact our hotline to correct the settings (e-mail hotline@vendor.example)";
                }
                else
                {
                    strMeldung = "Der Bilderupload ist in HIS::WIN nicht richtig konfiguriert! Bitte wenden Sie sich zur Korrektur der Einstellung an unsere Hotline (E-Mail hotline@vendor.example)";
                }
                oAntwort.addService("BILDERUPLOAD", false, strMeldung);
            }
            else
            {
                oAntwort.addService("BILDERUPLOAD", true, "");
            }
            if (strSprache == "EN")
            {
                strMeldung = "This function is only supported by HIS::ERP. Please contact our sales team for more information on HIS::ERP or to enquire about switching from HIS::WIN to HIS::ERP (e-mail sales@vendor.example)";
            }
            else
            {
                strMeldung = "Diese Funktion steht nur für HIS::ERP zur Verfügung. Für weitere Informationen zu HIS::ERP oder bei Interesse an einem Wechsel von HIS::WIN zu HIS::ERP wenden Sie sich bitte an unseren Vertrieb (E-Mail sales@vendor.example)";
            }
            // This service is always reported as unavailable, with a message in the chosen
            // language.
            oAntwort.addService("WALKTALK", false, strMeldung);

            return bSuccess;
        }
        #region ArtikelNeuPreiseNeuBestand
        /// <summary>
        /// Looks up one article by number or barcode and fills name, sizes, prices, stock and
        /// related articles into the response. Returns true only when the article was found;
        /// otherwise the response keeps an empty ArtNr and false is returned.
        /// </summary>
        public static bool holeArtikel(string strUser, Anfrage_ARTIKEL oAnfrage, out Antwort_Anfrage_ARTIKEL oAntwort)
        {
            bool bSuccess = false;
            bool bPreise = true;
			bool bBestand = true;

            oAntwort = new Antwort_Anfrage_ARTIKEL();
            oAntwort.ArtNr = "";
            // The input is trimmed with the database's own trim routine before its length is
            // tested, so padding in the request does not affect the six-character check.
            oAnfrage.artnr = DBCode.fabtrim(oAnfrage.artnr);

            bool bBarcode = false;
            // A six-character input is passed on with the barcode flag set, while longer inputs
            // are first checked as a barcode; a recognised barcode contributes its first six
            // characters, which later code also uses as the internal article number.
            if (oAnfrage.artnr.Length == 6)
            {
                bBarcode = true;
            }
            else
            {
                // PruefeBarcode returns an empty string when the input is not recognised; the
                // input then stays unchanged and is looked up with the flag off.
                string strBarcode = AI_Artikel.PruefeBarcode(oAnfrage.artnr);
                if (strBarcode != string.Empty)
                {
                    bBarcode = true;
                    oAnfrage.artnr = strBarcode.Substring(0, 6);
                }
            }
            // The article object is disposed in the finally block whatever happens inside,
            // including the early exit when the article is not valid.
            AI_Artikel oArtikel = new AI_Artikel(oAnfrage.artnr, bBarcode);
            try
            {
                if (oArtikel.istGueltig())
                {
                    bSuccess = true;
                    //Artikelstamm
                    AI_MobileApp_AppSettings oAppSettings = new AI_MobileApp_AppSettings(AI_MobileApp_AppSettings.getAppId(strUser));
                    string strIArtNr = oArtikel.getIArtNr();
                    oAntwort.ArtNr = AI_Einstellungen.ArtikelMitMaske(oArtikel.getArtikel_Nr().Trim());
                    oAntwort.BildNr = oArtikel.getIArtNr();
                    oAntwort.Hersteller = oArtikel.getLiefBez().Trim();
                    oAntwort.Bezeichnung = string.Format("{0} / {1}", oArtikel.getBezeich().Trim(), oArtikel.getSaisonBez().Trim());
                    oAntwort.HerstellerArtNr = string.Format("{0} / {1}/{2}", oArtikel.getLiefNr().Trim(), oArtikel.getFarbeBez().Trim(), oArtikel.getFarbTxt().Trim()).TrimEnd(new char[] { '/' });
                    oAntwort.Bestand = 0;
                    // Size names are indexed from 1 in the article, so size index i lives at
                    // straBezeichnung[i - 1]. For a range 3 to 5 the response gets three names
                    // taken from positions 2, 3 and 4.
                    string[] straBezeichnung = oArtikel.getGroeBezAll();
                    int iGrVon = (int)oArtikel.getGrVon();
                    int iGrBis = (int)oArtikel.getGrBis();
                    // Groessen holds exactly the article's size range; the price and stock helpers
                    // below index into it with size index minus the range start, so it must be
                    // filled before they run.
                    oAntwort.Groessen = new string[iGrBis - iGrVon + 1];
                    for (int i = iGrVon; i <= iGrBis; i++)
                    {
                        oAntwort.Groessen[i - iGrVon] = straBezeichnung[i - 1];
                    }
                    // The size list is only flagged for serialization for app version 1; later
                    // versions receive the size names through the per-size stock entries instead.
                    oAntwort.GroessenSpecified = m_iAppVersion == 1;

                    // Both switches are fixed to true here, so prices and stock are always filled
                    // for a valid article. Both use the same branch list from the article branch
                    // filter.
                    if (bPreise || bBestand)
                    {
                        List<string> listAppFilialen = getFilialen_AppId_Artikel(oAppSettings);

                        if (bPreise)
                        {
                            holeArtikel_Preis(ref oArtikel, ref oAntwort, listAppFilialen, oAppSettings.ArtikelFilialName);
                        }

                        if (bBestand)
                        {
                            // Version 2 and later get per-branch stock objects with names and
                            // addresses; version 1 and lower, including a version parsed as 0, get
                            // the older parallel arrays.
                            if (m_iAppVersion > 1)
                            {
                                holeArtikel_Bestand_V2(ref oArtikel, ref oAntwort, listAppFilialen, oAppSettings.ArtikelFilialName);
                            }
                            else
                            {
                                holeArtikel_Bestand_V1(ref oArtikel, ref oAntwort, listAppFilialen);
                            }
                        }
                    }

                    // Related articles are only built for app versions above 1; the model family
                    // is skipped entirely when the settings say it should not be shown.
                    if (m_iAppVersion > 1)
                    {
                        holeArtikel_VerwandschaftenErsatzartikel(ref oArtikel, ref oAntwort, oAppSettings);
                        if (oAppSettings.ArtikelVerwandtschaftenModellfamilie != AI_MobileApp_AppSettings.EMobileApp_VerwandtschaftenModellfamilie.KeineAnzeige)
                        {
                            holeArtikel_VerwandschaftenModellfamilie(ref oArtikel, ref oAntwort, oAppSettings);
                        }
                    }

                    // The relatives list is only marked for output when at least one relationship
                    // was added by the helpers above.
                    oAntwort.VerwandtschaftSpecified = oAntwort.Verwandtschaft.Count > 0;
                }
            }
            finally
            {
                if (oArtikel != null)
                {
                    oArtikel.Dispose();
                }
            }

            return bSuccess;
        }

        /// <summary>
        /// Fills the normal price (SVK), the current selling price (RVK) and the recommended price
        /// (UVP) per price group. Index 0 of each array holds the central price list under id "0",
        /// followed by one entry per branch that has its own prices and is allowed for the user.
        /// </summary>
        private static void holeArtikel_Preis(ref AI_Artikel oArtikel, ref Antwort_Anfrage_ARTIKEL oAntwort, List<string> listFilialen_AppId, AI_MobileApp_AppSettings.EMobileApp_FilialName iFilialName)
        {
            string strFil;
            string strIArtNr = oArtikel.getIArtNr();
            List<string> listFilialen = new List<string>();
            // First collects the branches that have a row for this article in the branch price
            // table and also pass the app's branch filter, each branch once, in the order of the
            // table index.
            using (DBDatei db = new DBDatei("FIL_PREI"))
            {
                if (db.isValid() && db.select("FIL_PREI") == DBCode.__r4success)
                {
                    db.HISSeek(strIArtNr);
                    // The seek positions on the first row for this internal number and the loop
                    // stops at the first row of another article or at end of file; a missing
                    // article gives an empty branch list and only the central prices.
                    while (db.GetStr("IARTNR") == strIArtNr && !db.eof())
                    {
                        strFil = db.GetStr("FILIALE");
                        if (listFilialen_AppId.Contains(strFil) && !listFilialen.Contains(strFil))
                        {
                            listFilialen.Add(strFil);
                        }
                        db.HISSkip();
                    }
                }
                if (db.isValid())
                {
                    db.close();
                }
            }

            // The three central entries use the currency of the main client, because getWaehrung
            // with an empty branch skips the branch lookup.
            Antwort_Anfrage_ARTIKEL_Filiale_Intv oSVK = new Antwort_Anfrage_ARTIKEL_Filiale_Intv("0");
            oSVK.Waehrung = getWaehrung("");
            SortedList<string, Antwort_Anfrage_ARTIKEL_Filiale_Intv> listSVK = new SortedList<string, Antwort_Anfrage_ARTIKEL_Filiale_Intv>();

            Antwort_Anfrage_ARTIKEL_Filiale_Intv oRVK = new Antwort_Anfrage_ARTIKEL_Filiale_Intv("0");
            oRVK.Waehrung = getWaehrung("");
            SortedList<string, Antwort_Anfrage_ARTIKEL_Filiale_Intv> listRVK = new SortedList<string, Antwort_Anfrage_ARTIKEL_Filiale_Intv>();

            Antwort_Anfrage_ARTIKEL_Filiale_Intv oUVP = new Antwort_Anfrage_ARTIKEL_Filiale_Intv("0");
            oUVP.Waehrung = getWaehrung("");
            List<string> listGroessenBezeich = new List<string>();

            // The first price group decides whether the central RVK list gets any lines at all:
            // bAktVkUngleichVk1 is computed only once, so later groups follow the first group's
            // decision.
            bool bErsterLauf = true;
            bool bAktVkUngleichVk1 = false;
            double dblVk1 = 0;

            foreach (AI_PreisGrp oPreisGrp in oArtikel.getPreisGrp())
            {
                // Each price group is labelled with the name of its highest size, found by
                // subtracting the article's first size index. With sizes starting at 1 and a group
                // ending at size 4, the label is Groessen[3].
                string strGrBezeich = oAntwort.Groessen[oPreisGrp.getGrBis() - (int)oArtikel.getGrVon()];
                listGroessenBezeich.Add(strGrBezeich);

                // On the first group the per-branch entries are created for both SVK and RVK, so
                // every branch entry gets the same number of lines as there are price groups.
                if (bErsterLauf)
                {
                    bErsterLauf = false;
                    dblVk1 = oPreisGrp.getVK1();
                    // The active price and VK1 are compared after rounding to two places, so a
                    // difference only in the third decimal does not count as a different current
                    // price.
                    bAktVkUngleichVk1 = Math.Round(oPreisGrp.getAktivPreisWert(), 2) != Math.Round(dblVk1, 2);

                    foreach (string strVal in listFilialen)
                    {
                        string strFilName = getFilialName(strVal, iFilialName);

                        listSVK.Add(strVal, new Antwort_Anfrage_ARTIKEL_Filiale_Intv(strVal));
                        listSVK[strVal].FilName = strFilName;
                        listSVK[strVal].Waehrung = getWaehrung(strVal);

                        listRVK.Add(strVal, new Antwort_Anfrage_ARTIKEL_Filiale_Intv(strVal));
                        listRVK[strVal].FilName = strFilName;
                        listRVK[strVal].Waehrung = getWaehrung(strVal);
                    }
                }

                // Each price line is a JSON object with one property, the size label mapped to the
                // price: a string with two decimals for app version 1, a double rounded to two
                // places otherwise.
                JObject oLine = new JObject();
                if (m_iAppVersion == 1)
                {
                    oLine.Add(strGrBezeich, formatPreis(oPreisGrp.getVK1()));
                }
                else
                {
                    oLine.Add(strGrBezeich, Math.Round(oPreisGrp.getVK1(), 2));
                }
                oSVK.Intv.Add(oLine);

                // The central RVK list only receives lines when the first group's active price
                // differed from its VK1; otherwise it stays empty.
                if (bAktVkUngleichVk1)
                {
                    oLine = new JObject();
                    if (m_iAppVersion == 1)
                    {
                        oLine.Add(strGrBezeich, formatPreis(oPreisGrp.getAktivPreisWert()));
                    }
                    else
                    {
                        oLine.Add(strGrBezeich, Math.Round(oPreisGrp.getAktivPreisWert(), 2));
                    }
                    oRVK.Intv.Add(oLine);
                }

                // The recommended price is always written as zero for every group, so UVP carries
                // the size labels only.
                oLine = new JObject();
                if (m_iAppVersion == 1)
                {
                    oLine.Add(strGrBezeich, "0");
                }
                else
                {
                    oLine.Add(strGrBezeich, 0.0);
                }
                oUVP.Intv.Add(oLine);

                // Per branch, the first value from getVkPreise is the normal price. When the
                // second or third value is non-zero the current price comes from getAktivPreis;
                // otherwise the normal price is repeated, so both lists always have a line for
                // every group.
                foreach (string strVal in listFilialen)
                {
                    double[] straVerkaufspreise;
                    oArtikel.getVkPreise(strVal, oPreisGrp.getGrBis(), out straVerkaufspreise);
                    double dblVk = straVerkaufspreise[0];
                    oLine = new JObject();
                    if (m_iAppVersion == 1)
                    {
                        oLine.Add(strGrBezeich, formatPreis(dblVk));
                    }
                    else
                    {
                        oLine.Add(strGrBezeich, Math.Round(dblVk, 2));
                    }
                    listSVK[strVal].Intv.Add(oLine);

                    if (straVerkaufspreise[1] != 0 || straVerkaufspreise[2] != 0)
                    {
                        double dblAkt = oArtikel.getAktivPreis(strVal, oPreisGrp.getGrBis());
                        oLine = new JObject();
                        if (m_iAppVersion == 1)
                        {
                            oLine.Add(strGrBezeich, formatPreis(dblAkt));
                        }
                        else
                        {
                            oLine.Add(strGrBezeich, Math.Round(dblAkt, 2));
                        }
                        listRVK[strVal].Intv.Add(oLine);
                    }
                    else
                    {
                        oLine = new JObject();
                        if (m_iAppVersion == 1)
                        {
                            oLine.Add(strGrBezeich, formatPreis(dblVk));
                        }
                        else
                        {
                            oLine.Add(strGrBezeich, Math.Round(dblVk, 2));
                        }
                        listRVK[strVal].Intv.Add(oLine);
                    }
                }
            }

            // Drops a branch's RVK entry when every line equals its SVK line once both values are
            // converted to strings; the flag is set as soon as one line differs and then the entry
            // is kept. A branch with 19.95 in both lists for all groups therefore appears in SVK
            // only.
            foreach (var Filiale in listSVK)
            {
                bool bFilialeGleich = false;
                for (int i = 0; i < Filiale.Value.Intv.Count(); i++)
                {
                    // Lines are matched by position, which works because both lists of a branch
                    // received exactly one line per price group in the same order, and
                    // listGroessenBezeich holds the label for each position.
                    if ((string)Filiale.Value.Intv[i][listGroessenBezeich[i]] != (string)listRVK[Filiale.Key].Intv[i][listGroessenBezeich[i]])
                    {
                        bFilialeGleich = true;
                        break;
                    }
                }
                if (!bFilialeGleich)
                {
                    listRVK.Remove(Filiale.Key);
                }
            }

            // The arrays are one longer than the branch count because position 0 is the central
            // entry; branches follow in the key order of the sorted list, so ascending branch
            // numbers as strings.
            oAntwort.SVK = new Antwort_Anfrage_ARTIKEL_Filiale_Intv[listSVK.Count() + 1];
            oAntwort.SVK[0] = oSVK;
            int iFilCounter = 0;
            foreach (var Filiale in listSVK)
            {
                oAntwort.SVK[1 + iFilCounter] = Filiale.Value;
                iFilCounter++;
            }

            oAntwort.RVK = new Antwort_Anfrage_ARTIKEL_Filiale_Intv[listRVK.Count() + 1];
            oAntwort.RVK[0] = oRVK;
            iFilCounter = 0;
            foreach (var Filiale in listRVK)
            {
                oAntwort.RVK[1 + iFilCounter] = Filiale.Value;
                iFilCounter++;
            }

            // UVP only ever contains the central entry.
            oAntwort.UVP = new Antwort_Anfrage_ARTIKEL_Filiale_Intv[1];
            oAntwort.UVP[0] = oUVP;
        }

        /// <summary>
        /// Version 1 stock layout: a sorted int array of branch numbers and a parallel jagged array
        /// with one stock value per size for each branch, plus the total in Bestand.
        /// </summary>
        private static void holeArtikel_Bestand_V1(ref AI_Artikel oArtikel, ref Antwort_Anfrage_ARTIKEL oAntwort, List<string> listFilialen_AppId)
        {
            int iGrVon = (int)oArtikel.getGrVon();
            int iGrBis = (int)oArtikel.getGrBis();
            List<string> listFilialen = new List<string>();
            // Virtual stock comes back per allowed branch as an array indexed by size index minus
            // 1, the same convention as the size names.
            SortedList<string, int[]> listBestand = oArtikel.getVirtuellBestAll(listFilialen_AppId.ToArray());
            foreach (var Filiale in listBestand)
            {
                // A branch is listed when any size in the range has a non-zero stock, which also
                // includes branches that only have negative stock.
                for (int i = iGrVon; i <= iGrBis; i++)
                {
                    if (Filiale.Value[i - 1] != 0)
                    {
                        listFilialen.Add(Filiale.Key);
                        break;
                    }
                }
            }
            // The branch numbers are sorted as strings before conversion; Convert.ToInt32 then
            // requires each branch number to be numeric text.
            listFilialen.Sort();

            oAntwort.Filialen = new int[listFilialen.Count];
            for (int i = 0; i < listFilialen.Count; i++)
            {
                oAntwort.Filialen[i] = Convert.ToInt32(listFilialen[i]);
            }

            // Each row has one slot per name in Groessen, written at size index minus range start,
            // so row i lines up with Filialen[i].
            oAntwort.Filialbestaende = new int[oAntwort.Filialen.Length][];
            for (int i = 0; i < listFilialen.Count; i++)
            {
                if (listFilialen.Contains(listFilialen[i]))
                {
                    oAntwort.Filialbestaende[i] = new int[oAntwort.Groessen.Count()];
                    for (int j = iGrVon; j <= iGrBis; j++)
                    {
                        oAntwort.Filialbestaende[i][j - iGrVon] = listBestand[listFilialen[i]][j - 1];
                        oAntwort.Bestand += listBestand[listFilialen[i]][j - 1];
                    }
                }
                else
                {
                    oAntwort.Filialbestaende[i] = new int[oAntwort.Groessen.Count()];
                    for (int j = iGrVon; j <= iGrBis; j++)
                    {
                        oAntwort.Filialbestaende[i][j - iGrVon] = 0;
                    }
                }
            }
            // The version 1 fields are marked for output and the version 2 list is cleared and
            // hidden, so a response never carries both layouts.
            oAntwort.FilialenSpecified = true;
            oAntwort.FilialbestaendeSpecified = true;
            oAntwort.FilialenBestaende = null;
            oAntwort.FilialenBestaendeSpecified = false;
        }

        /// <summary>
        /// Version 2 stock layout: one object per branch with positive stock in any size,
        /// containing name, address, currency and the sizes that have positive stock, in ascending
        /// branch number order.
        /// </summary>
        private static void holeArtikel_Bestand_V2(ref AI_Artikel oArtikel, ref Antwort_Anfrage_ARTIKEL oAntwort, List<string> listFilialen_AppId, AI_MobileApp_AppSettings.EMobileApp_FilialName iFilialName)
        {
            int iGrVon = (int)oArtikel.getGrVon();
            int iGrBis = (int)oArtikel.getGrBis();
            List<string> listFilialen = new List<string>();
            SortedList<string, int[]> listBestand = oArtikel.getVirtuellBestAll(listFilialen_AppId.ToArray());
            foreach (var Filiale in listBestand)
            {
                for (int i = iGrVon; i <= iGrBis; i++)
                {
                    // Unlike the version 1 layout, only positive stock counts here, so a branch
                    // whose sizes are all zero or negative is left out and negative values never
                    // reduce the totals.
                    if (Filiale.Value[i - 1] > 0)
                    {
                        listFilialen.Add(Filiale.Key);
                        break;
                    }
                }
            }
            listFilialen.Sort();
            // Each iteration fetches the branch record for name and address, so the cost grows
            // with the number of branches that carry stock.
            foreach (var Filiale in listFilialen)
            {
                Antwort_Anfrage_ARTIKEL_Filialbestand oFilialbestand = new Antwort_Anfrage_ARTIKEL_Filialbestand();
                oFilialbestand.FilNr = Filiale;
                oFilialbestand.FilName = getFilialName(Filiale, iFilialName);
                using (AI_Filiale oFiliale = AI_Filiale.getObject(Filiale))
                {
                    // The address is joined as street, postcode and town, each trimmed, and ends
                    // with a comma and a space.
                    oFilialbestand.FilAdresse = oFiliale.getStrasse().Trim() + ", " + oFiliale.getPLZ().Trim() + " " + oFiliale.getOrt().Trim() + ", ";
                }
                oFilialbestand.Waehrung = getWaehrung(Filiale);
                oFilialbestand.FilialBestandTyp = new List<Antwort_Anfrage_ARTIKEL_Filialbestand_FilialBestandTyp>();
                Antwort_Anfrage_ARTIKEL_Filialbestand_FilialBestandTyp oFilialBestandTyp = new Antwort_Anfrage_ARTIKEL_Filialbestand_FilialBestandTyp();
                // All sizes go into a single stock type object; GGIndex carries the absolute size
                // index, while Groesse uses the same index shifted by the range start into
                // Groessen.
                for (int i = iGrVon; i <= iGrBis; i++)
                {
                    if (listBestand[Filiale][i - 1] > 0)
                    {
                        Antwort_Anfrage_ARTIKEL_Filialbestand_GroessenBestand oGroessenBestand = new Antwort_Anfrage_ARTIKEL_Filialbestand_GroessenBestand();
                        // The price per size is set to 0.0 in this layout.
                        oGroessenBestand.GGIndex = i;
                        oGroessenBestand.Groesse = oAntwort.Groessen[i - iGrVon];
                        oGroessenBestand.Bestand = listBestand[Filiale][i - 1];
                        oGroessenBestand.Preis = 0.0;
                        oFilialBestandTyp.GesamtBestTyp += oGroessenBestand.Bestand;
                        oFilialBestandTyp.GroessenBestaende.Add(oGroessenBestand);
                    }
                }
                // Totals roll up in three steps: sizes into the type, the type into the branch,
                // and the branch into the article's overall Bestand.
                oFilialbestand.Gesamtbestand += oFilialBestandTyp.GesamtBestTyp;
                oFilialbestand.FilialBestandTyp.Add(oFilialBestandTyp);
                oAntwort.Bestand += oFilialbestand.Gesamtbestand;

                oAntwort.FilialenBestaende.Add(oFilialbestand);
            }

            // The version 1 arrays are cleared and hidden so that only the list form is sent.
            oAntwort.Filialen = null;
            oAntwort.FilialenSpecified = false;
            oAntwort.Filialbestaende = null;
            oAntwort.FilialbestaendeSpecified = false;
            oAntwort.FilialenBestaendeSpecified = true;
        }

        /// <summary>
        /// Adds a predecessor or successor relationship when the article's replacement field starts
        /// with "alt:" or "neu:"; any other content means there is no such relationship and nothing
        /// is added.
        /// </summary>
        private static void holeArtikel_VerwandschaftenErsatzartikel(ref AI_Artikel oArtikel, ref Antwort_Anfrage_ARTIKEL oAntwort, AI_MobileApp_AppSettings oAppSettings)
        {
            string strErsatzArt = oArtikel.getErsatzArt();
            if (!strErsatzArt.StartsWith("alt:") && !strErsatzArt.StartsWith("neu:"))
            {
                return;
            }

            // "alt:" marks the referenced article as predecessor, "neu:" as successor.
            string strVerwBezeichnung = strErsatzArt.StartsWith("alt:") ? "Vorgänger" : "Nachfolger";

            // Everything after the first colon is taken as the article number of the related
            // article and trimmed the same way as user input; it is then loaded as a plain article
            // number, not as a barcode.
            strErsatzArt = DBCode.fabtrim(strErsatzArt.Substring(strErsatzArt.IndexOf(":") + 1)).Trim();
            using (AI_Artikel oArtikelVerw = new AI_Artikel(strErsatzArt, false))
            {
                // Only a valid related article produces an entry; an unknown number is silently
                // ignored.
                if (oArtikelVerw.istGueltig())
                {
                    //ErsatzArtikel gefunden
                    Antwort_Anfrage_ARTIKEL_Verwandtschaft oVerwandschaft = new Antwort_Anfrage_ARTIKEL_Verwandtschaft();
                    oVerwandschaft.VerwBezeichnung = strVerwBezeichnung;
                    string strHerstArtNr = string.Format("{0} / {1}", oArtikelVerw.getLiefNr().Trim(), oArtikelVerw.getFarbTxt().Trim());
                    string strBezeichnung = string.Format("{0} / {1}", oArtikelVerw.getBezeich().Trim(), oArtikelVerw.getSaisonBez().Trim());
                    Antwort_Anfrage_ARTIKEL_Verwandtschaft_Produkt oProdukt = getVerwandtschaftProdukt(
                                oArtikelVerw.getIArtNr(),
                                oArtikelVerw.getArtikel_Nr(),
                                oArtikelVerw.getLiefBez().Trim(),
                                strHerstArtNr,
                                strBezeichnung,
                                oAppSettings.ArtikelVerwandtschaftenMitBild);
                    oVerwandschaft.Produkte.Add(oProdukt);
                    oAntwort.Verwandtschaft.Add(oVerwandschaft);
                }
            }
        }

        /// <summary>
        /// Lists the other members of the article's model family as one relationship named
        /// "Modellfamilie". The settings choose whether the family is found with the MitEinsatz
        /// method or the stock-based method.
        /// </summary>
        private static void holeArtikel_VerwandschaftenModellfamilie(ref AI_Artikel oArtikel, ref Antwort_Anfrage_ARTIKEL oAntwort, AI_MobileApp_AppSettings oAppSettings)
        {
            ArrayList arRetFamilie = new ArrayList();
            if (oAppSettings.ArtikelVerwandtschaftenModellfamilie == AI_MobileApp_AppSettings.EMobileApp_VerwandtschaftenModellfamilie.MitEinsatz)
            {
                oArtikel.getModellFamilieEinsatz(arRetFamilie);
            }
            else
            {
                oArtikel.getModellFamilieBestand(arRetFamilie);
            }
            // A family with only one member holds at most the article itself, so nothing is added
            // unless there are at least two.
            if (arRetFamilie.Count > 1)
            {
                Antwort_Anfrage_ARTIKEL_Verwandtschaft oVerwandschaft = new Antwort_Anfrage_ARTIKEL_Verwandtschaft();
                oVerwandschaft.VerwBezeichnung = "Modellfamilie";
                for (int i = 0; i < arRetFamilie.Count; i++)
                {
                    AI_Artikel.STRUCT_Modellfamilie oStructFamilie = (AI_Artikel.STRUCT_Modellfamilie)arRetFamilie[i];
                    // The requested article is skipped by its internal number so that it never
                    // appears among its own relatives.
                    if (oStructFamilie.strIArtNr != oArtikel.getIArtNr())
                    {
                        string strBezeichnung = "";
                        // Descriptions are only loaded for families with fewer than 10 members;
                        // larger families get empty descriptions and no extra article is opened
                        // per member.
                        if (arRetFamilie.Count < 10)
                        {
                            using (AI_Artikel oArtVerw = new AI_Artikel(oStructFamilie.strArtikelNr, false))
                            {
                                if (oArtVerw.istGueltig())
                                {
                                    strBezeichnung = string.Format("{0} / {1}", oArtVerw.getBezeich().Trim(), oArtVerw.getSaisonBez().Trim());
                                }
                            }
                        }
                        // A member is listed once, as soon as any value in its vSorti list is
                        // greater than zero; members with no positive value there are left out.
                        for (int j = 0; j < oStructFamilie.vSorti.Count; j++)
                        {
                            if ((int)oStructFamilie.vSorti[j] > 0)
                            {
                                Antwort_Anfrage_ARTIKEL_Verwandtschaft_Produkt oProdukt = getVerwandtschaftProdukt(
                                    oStructFamilie.strIArtNr,
                                    oStructFamilie.strArtikelNr,
                                    oAntwort.Hersteller,
                                    oStructFamilie.strFabArtNr,
                                    strBezeichnung,
                                    oAppSettings.ArtikelVerwandtschaftenMitBild);
                                oVerwandschaft.Produkte.Add(oProdukt);
                                break;
                            }
                        }
                    }
                }
                // The relationship is only attached when at least one member passed the filters
                // above.
                if (oVerwandschaft.Produkte.Count > 0)
                {
                    oAntwort.Verwandtschaft.Add(oVerwandschaft);
                }
            }
        }

        /// <summary>
        /// Builds one related product entry; the picture is only loaded and base64-encoded when the
        /// settings ask for pictures, otherwise Bild stays empty.
        /// </summary>
        private static Antwort_Anfrage_ARTIKEL_Verwandtschaft_Produkt getVerwandtschaftProdukt(string strIArtNr, string strArtikelNr, string strHersteller, string strFabArtNr, string strBezeichnung, bool bMitBild)
        {
            return new Antwort_Anfrage_ARTIKEL_Verwandtschaft_Produkt()
            {
                ArtNr = AI_Einstellungen.ArtikelMitMaske(strArtikelNr),
                Hersteller = strHersteller,
                HerstArtNr = strFabArtNr,
                Bezeichnung = strBezeichnung,
                Bild = bMitBild ? holeArtikelbild(strIArtNr) : ""
            };
        }

        #endregion ArtikelNeuPreiseNeuBestand
        /// <summary>
        /// Returns one article picture as base64 for the app, either by picture number or by
        /// article number; an article that cannot be found gives an empty image string.
        /// </summary>
        public static void holeArtikelbild(string strUser, Anfrage_BILDER oAnfrage, out Antwort_Anfrage_BILDER oAntwort)
        {
            oAntwort = new Antwort_Anfrage_BILDER();
            oAntwort.image = "";

            string strIArtNr = "";
            if (oAnfrage.bildnr != null && oAnfrage.bildnr != string.Empty)
            {
                //App übergibt IArtNr/Bildnummer
                strIArtNr = oAnfrage.bildnr;
            }
            else
            {
                //Bildnummer muss erst ermittelt werden
                using (DBDatei db = new DBDatei("ARTIKEL"))
                {
                    // The lookup uses the ARTNR index of the article table.
                    if (db.isValid() && db.select("ARTNR") == DBCode.__r4success)
                    {
                        // Only digits are kept from the requested article number, so mask
                        // separators are dropped; for example "12-345-6" becomes "123456" before
                        // the seek.
                        string strNum = "1234567890";
                        string strFabArtNr = "";
                        for (int i = 0; i < oAnfrage.artnr.Length; i++)
                        {
                            if (strNum.Contains(oAnfrage.artnr.Substring(i, 1)))
                            {
                                strFabArtNr += oAnfrage.artnr.Substring(i, 1);
                            }
                        }
                        // A failed seek leaves strIArtNr empty, which the private overload rejects
                        // by length and answers with an empty string.
                        if (db.HISSeek(strFabArtNr) == DBCode.__r4success)
                        {
                            strIArtNr = db.GetStr("IARTNR");
                        }
                    }
                    if (db.isValid())
                    {
                        db.close();
                    }
                }
            }

            // Both ways end in the private overload, which handles the cached copy and any error.
            oAntwort.image = holeArtikelbild(strIArtNr);
        }
        /// <summary>
        /// Returns the cached copy of an article picture as base64, first regenerating the cache
        /// when the source picture is newer; every failure yields an empty string.
        /// </summary>
        private static string holeArtikelbild(string strIArtNr)
        {
            // Only six-character internal numbers without characters that are invalid in file
            // names are accepted, because the value is used directly in file paths below.
            if (strIArtNr.Length != 6 || strIArtNr.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
            {
                return "";
            }

            try
            {
                // Source pictures live in a subfolder named after the first three characters of
                // the internal number, for example number 123456 in folder 123 as 123456.JPG.
                string strBild = Path.Combine(DBCode.GetBILDER(), strIArtNr.Substring(0, 3), strIArtNr + ".JPG");
                // The cached copy sits in the same subfolder layout below the STAMP folder of the
                // database directory, and it is the only file that is returned.
                string strBildAlt = Path.Combine(DBCode.GetDBF(), "STAMP", strIArtNr.Substring(0, 3), strIArtNr + ".JPG");
                if (File.Exists(strBild))
                {
                    // The cache is rebuilt when the source exists and either no cached copy exists
                    // or the source was written later than the cache.
                    if (!File.Exists(strBildAlt) || new FileInfo(strBild).LastWriteTime > new FileInfo(strBildAlt).LastWriteTime)
                    {
                        string strPath = DBCode.GetSCHUH();
                        // The external stamp tool reads a list file named after the internal
                        // number: a header line "@LISTE" followed by the number itself.
                        string strFileMkStamp = Path.Combine(strPath, string.Format("mkstamp_{0}.txt", strIArtNr));
                        using (StreamWriter writer = new StreamWriter(strFileMkStamp, false))
                        {
                            writer.WriteLine("@LISTE");
                            writer.WriteLine(strIArtNr);
                            writer.Close();
                        }
                        Process pb = new Process();
                        // The tool is started from the program directory with that directory as
                        // working directory and gets "STAMP", the list file and "ALL" as
                        // arguments.
                        pb.StartInfo = new ProcessStartInfo(Path.Combine(strPath, "mkstamp.exe"));
                        pb.StartInfo.WorkingDirectory = strPath;
                        pb.StartInfo.Arguments = "STAMP " + strFileMkStamp + " ALL";
                        pb.Start();
                        // The request blocks until the tool exits, so the cached copy is complete
                        // before it is read below; the list file is removed afterwards and a
                        // failed delete is ignored.
                        pb.WaitForExit();
                        try
                        {
                            File.Delete(strFileMkStamp);
                        }
                        catch { }
                    }
                }
                // If the source picture is missing but an old cache file exists, the old cached
                // copy is still returned.
                if (File.Exists(strBildAlt))
                {
                    return Convert.ToBase64String(File.ReadAllBytes(strBildAlt));
                }
                return "";
            }
            catch
            {
                return "";
            }
        }
        #region UmsatzTag
        /// <summary>
        /// Daily sales for one branch, split into hours, with a previous-year comparison on the
        /// weekday-aligned date from getDatumVJ.
        /// </summary>
        public static void holeUmsatz(string strUser, Anfrage_UMSATZ oAnfrage, out Antwort_Anfrage_UMSATZ_TAG oAntwort)
        {
            string strEigeneFiliale = AI_Einstellungen.SumZeiFIL();
            AI_MobileApp_AppSettings oAppSettings = new AI_MobileApp_AppSettings(AI_MobileApp_AppSettings.getAppId(strUser));
            bool bVergleichszeitraumHIS = oAppSettings.UmsatzVergleichszeitraumHIS;
            List<string> listFilialen = getFilialen_AppId_Umsatz(oAppSettings);

            // A prefix before the first space, such as a weekday abbreviation, is cut off so that
            // only the dotted date remains.
            int idx = oAnfrage.datum.IndexOf(" ");
            if (idx >= 0)
            {
                oAnfrage.datum = oAnfrage.datum.Substring(idx + 1);
            }
            // The date is read as day.month.year between the first and last dot; when the dots are
            // missing or the numbers do not form a valid date, today is used.
            idx = oAnfrage.datum.IndexOf(".");
            int idx2 = oAnfrage.datum.LastIndexOf(".");
            DateTime dtDatum1 = DateTime.Now;
            if (idx > 0 && idx2 > idx)
            {
                try
                {
                    dtDatum1 = new DateTime(Convert.ToInt32(oAnfrage.datum.Substring(idx2 + 1)), Convert.ToInt32(oAnfrage.datum.Substring(idx + 1, idx2 - idx - 1)), Convert.ToInt32(oAnfrage.datum.Substring(0, idx)));
                }
                catch
                {

                }
            }
            DateTime dtDatumReal1 = dtDatum1;
            DateTime dtDatumReal2 = dtDatum1;
            // The comparison day respects the user's setting for the comparison period through
            // getDatumVJ.
            DateTime dtDatumVJ1 = getDatumVJ(dtDatum1, bVergleichszeitraumHIS);
            DateTime dtDatumVJ2 = dtDatumVJ1;

            // The requested branch is left-padded with zeros to the length of the own branch
            // number, so "5" becomes "005" when that number has three characters.
            string strFilialeVal = oAnfrage.filiale.PadLeft(strEigeneFiliale.Length, '0');
            List<string> liststrFiliale = new List<string>();
            // A branch outside the user's sales filter is not added, so the aggregation receives
            // an empty list for it.
            if (listFilialen.Contains(strFilialeVal))
            {
                liststrFiliale.Add(strFilialeVal);
            }

            bool bHasOutputSpalten = false;
            bool bAusBuchungsdatum = true;
            bool bGruppenpreise = true;
            EMobileApp_Umsatz_Modus iModus = EMobileApp_Umsatz_Modus.Tagesumsatz;
            AI_WaitForm oWaitForm = null;
            // Day mode reads by booking date with group prices and without extra output columns;
            // the start and end are the same day for both periods.
            SortedList<string, AI_MobileApp_Umsatz> listMobileApp_Umsatz = AI_MobileApp_Umsatz.ermittleMobileApp_Umsatz(
                                            dtDatumReal1, dtDatumReal2,
                                            dtDatumVJ1, dtDatumVJ2,
                                            liststrFiliale,
                                            bHasOutputSpalten,
                                            bAusBuchungsdatum,
                                            bGruppenpreise,
                                            iModus,
                                            ref oWaitForm
                                            );
            oAntwort = new Antwort_Anfrage_UMSATZ_TAG();
            oAntwort.Waehrung = getWaehrung("");
            // The date label uses German culture so the weekday abbreviation is German, followed
            // by dd.MM.yyyy.
            oAntwort.Datum = dtDatum1.ToString("ddd dd.MM.yyyy", new System.Globalization.CultureInfo("de-DE"));
            string strKeyDatum;
            string strJahr = string.Format("{0:D04}", dtDatum1.Year);
            string strMonat = string.Format("{0:D02}", dtDatum1.Month);
            string strTag = string.Format("{0:D02}", dtDatum1.Day);
            int iMaxStunde = -1;
            int iMinStunde = -1;
            // The scan from hour 23 down to 0 finds the latest and earliest hour with data under
            // the own branch key, so the output covers only that span.
            for (int i = 23; i >= 0; i--)
            {
                string strStunde = string.Format("{0:D02}", i);
                strKeyDatum = AI_MobileApp_Umsatz.getKey(EMobileApp_Umsatz_Modus.Tagesumsatz, strEigeneFiliale, strJahr, strMonat, strTag, strStunde);
                if (listMobileApp_Umsatz.ContainsKey(strKeyDatum))
                {
                    if (iMaxStunde == -1)
                    {
                        iMaxStunde = i;
                    }
                    iMinStunde = i;
                }
            }
            // Hours inside the span without data are still listed with zero values from a fresh
            // sales object, giving the app a continuous range from the latest hour down to the
            // earliest.
            for (int i = iMaxStunde; i >= iMinStunde; i--)
            {
                string strStunde = string.Format("{0:D02}", i);
                Antwort_Anfrage_UMSATZ_TAG_Zeitabschnitt oTag = new Antwort_Anfrage_UMSATZ_TAG_Zeitabschnitt();
                // The label covers one hour; hour 23 wraps its end to 00, giving "23:00 - 00:00".
                oTag.Zeitabschnitt = string.Format("{0:D02}:00 - {1:D02}:00", i, i == 23 ? 0 : i + 1);
                strKeyDatum = AI_MobileApp_Umsatz.getKey(EMobileApp_Umsatz_Modus.Tagesumsatz, strEigeneFiliale, strJahr, strMonat, strTag, strStunde);
                AI_MobileApp_Umsatz oUmsatz;
                if (listMobileApp_Umsatz.ContainsKey(strKeyDatum))
                {
                    oUmsatz = listMobileApp_Umsatz[strKeyDatum];
                }
                else
                {
                    oUmsatz = new AI_MobileApp_Umsatz(strEigeneFiliale, strJahr, strMonat, strTag, strStunde);
                }
                // Index 0 carries the sales amount and index 1 the count; version 1 gets both as
                // strings, later versions an amount rounded to two places and an integer count.
                if (m_iAppVersion == 1)
                {
                    oTag.RealUms[0] = formatPreis(oUmsatz.Umsatz_Summe);
                    oTag.RealUms[1] = oUmsatz.Umsatz_Anzahl.ToString();
                    oTag.VJUms[0] = formatPreis(oUmsatz.Umsatz_SummeVJ);
                    oTag.VJUms[1] = oUmsatz.Umsatz_AnzahlVJ.ToString();
                }
                else
                {
                    oTag.RealUms[0] = Math.Round(oUmsatz.Umsatz_Summe, 2);
                    oTag.RealUms[1] = oUmsatz.Umsatz_Anzahl;
                    oTag.VJUms[0] = Math.Round(oUmsatz.Umsatz_SummeVJ, 2);
                    oTag.VJUms[1] = oUmsatz.Umsatz_AnzahlVJ;
                }
                oAntwort.ZeitabschnittUms.Add(oTag);
            }
        }
        #endregion UmsatzTag
        #region UmsatzJahr
        /// <summary>
        /// Sales for the last twelve months including the current one, per month for the whole
        /// company and for each branch in the user's sales filter, each compared with the same
        /// months one year earlier.
        /// </summary>
        public static void holeUmsatz(string strUser, Anfrage_UMSATZ oAnfrage, out Antwort_Anfrage_UMSATZ_JAHR oAntwort)
        {
            string strEigeneFiliale = AI_Einstellungen.SumZeiFIL();
            // When the settings file sets this flag to "1", branch labels get the branch short
            // text appended to the number.
            bool bFilialeMitKurztext = MiroRoNET.GetIni("Allgemein", "FilialeMitKurztext", "0", getIniDatei()) == "1";

            string strKeyDatum;
            AI_MobileApp_AppSettings oAppSettings = new AI_MobileApp_AppSettings(AI_MobileApp_AppSettings.getAppId(strUser));
            bool bVergleichszeitraumHIS = oAppSettings.UmsatzVergleichszeitraumHIS;
            List<string> listFilialen = getFilialen_AppId_Umsatz(oAppSettings);

            DateTime dtDatum = DateTime.Now;

            // The period starts on the first day of the month eleven months back, so with the
            // current month being March it starts on 1 April of the previous year; the request
            // date is not used.
            DateTime dtDatumVon = dtDatum.AddYears(-1).AddMonths(1);
            dtDatumVon = new DateTime(dtDatumVon.Year, dtDatumVon.Month, 1);

            // The period ends on today's date.
            DateTime dtDatumBis = new DateTime(dtDatum.Year, dtDatum.Month, DateTime.Now.Day);

            // The comparison period is shifted by exactly one year without weekday alignment,
            // unlike the daily and monthly answers.
            DateTime dtDatumVonVJ = dtDatumVon.AddYears(-1);
            DateTime dtDatumBisVJ = dtDatumBis.AddYears(-1);

            bool bHasOutputSpalten = true;
            bool bAusBuchungsdatum = false;
            bool bGruppenpreise = true;
            EMobileApp_Umsatz_Modus iModus = EMobileApp_Umsatz_Modus.Jahresumsatz;
            AI_WaitForm oWaitForm = null;
            // Year mode reads without booking date and with extra output columns, and covers all
            // branches in the filter.
            SortedList<string, AI_MobileApp_Umsatz> listMobileApp_Umsatz = AI_MobileApp_Umsatz.ermittleMobileApp_Umsatz(
                                            dtDatumVon, dtDatumBis,
                                            dtDatumVonVJ, dtDatumBisVJ,
                                            listFilialen,
                                            bHasOutputSpalten,
                                            bAusBuchungsdatum,
                                            bGruppenpreise,
                                            iModus,
                                            ref oWaitForm
                                            );
            oAntwort = new Antwort_Anfrage_UMSATZ_JAHR();
            oAntwort.Waehrung = getWaehrung("");
            // Twelve entries are produced, index 0 being the current month and index 11 the
            // earliest month, each looked up by year and month only.
            for (int i = 0; i < 12; i++)
            {
                string strJahr = string.Format("{0:D04}", dtDatum.AddMonths(-1 * i).Year);
                string strMonat = string.Format("{0:D02}", dtDatum.AddMonths(-1 * i).Month);
                string strMonat2 = "";
                // German three-letter month names, used both for the company entry and as the
                // property name of the per-branch block.
                switch (strMonat)
                {
                    case "01":
                        strMonat2 = "Jan";
                        break;
                    case "02":
                        strMonat2 = "Feb";
                        break;
                    case "03":
                        strMonat2 = "Mrz";
                        break;
                    case "04":
                        strMonat2 = "Apr";
                        break;
                    case "05":
                        strMonat2 = "Mai";
                        break;
                    case "06":
                        strMonat2 = "Jun";
                        break;
                    case "07":
                        strMonat2 = "Jul";
                        break;
                    case "08":
                        strMonat2 = "Aug";
                        break;
                    case "09":
                        strMonat2 = "Sep";
                        break;
                    case "10":
                        strMonat2 = "Okt";
                        break;
                    case "11":
                        strMonat2 = "Nov";
                        break;
                    case "12":
                        strMonat2 = "Dez";
                        break;
                }
                Antwort_Anfrage_UMSATZ_JAHR_Monat_Unternehmen oUnternehmen = new Antwort_Anfrage_UMSATZ_JAHR_Monat_Unternehmen();
                oUnternehmen.Datum = string.Format("{0} {1}", strMonat2, strJahr);

                // The company total is read under the own branch number; a missing key yields zero
                // values from a new empty sales object.
                strKeyDatum = AI_MobileApp_Umsatz.getKey(EMobileApp_Umsatz_Modus.Jahresumsatz, strEigeneFiliale, strJahr, strMonat, "", "");
                AI_MobileApp_Umsatz oUmsatz;
                if (listMobileApp_Umsatz.ContainsKey(strKeyDatum))
                {
                    oUmsatz = listMobileApp_Umsatz[strKeyDatum];
                }
                else
                {
                    oUmsatz = new AI_MobileApp_Umsatz(strEigeneFiliale, strJahr, strMonat, "", "");
                }

                if (m_iAppVersion == 1)
                {
                    oUnternehmen.RealUmsatz[0] = formatPreis(oUmsatz.Umsatz_Summe);
                    oUnternehmen.RealUmsatz[1] = oUmsatz.Umsatz_Anzahl.ToString();
                    oUnternehmen.VJUmsatz[0] = formatPreis(oUmsatz.Umsatz_SummeVJ);
                    oUnternehmen.VJUmsatz[1] = oUmsatz.Umsatz_AnzahlVJ.ToString();
                }
                else
                {
                    oUnternehmen.RealUmsatz[0] = Math.Round(oUmsatz.Umsatz_Summe, 2);
                    oUnternehmen.RealUmsatz[1] = oUmsatz.Umsatz_Anzahl;
                    oUnternehmen.VJUmsatz[0] = Math.Round(oUmsatz.Umsatz_SummeVJ, 2);
                    oUnternehmen.VJUmsatz[1] = oUmsatz.Umsatz_AnzahlVJ;
                }
                // The company array is filled by position, so Unternehmen[0] is always the current
                // month.
                oAntwort.Unternehmen[i] = oUnternehmen;

                List<Antwort_Anfrage_UMSATZ_JAHR_Monat_Filiale> listFiliale = new List<Antwort_Anfrage_UMSATZ_JAHR_Monat_Filiale>();
                // Every branch of the filter appears in every month, with zeros when no data
                // exists for it.
                foreach (string Filiale in listFilialen)
                {
                    strKeyDatum = AI_MobileApp_Umsatz.getKey(EMobileApp_Umsatz_Modus.Jahresumsatz, Filiale, strJahr, strMonat, "", "");
                    AI_MobileApp_Umsatz oUmsatzFil;
                    if (listMobileApp_Umsatz.ContainsKey(strKeyDatum))
                    {
                        oUmsatzFil = listMobileApp_Umsatz[strKeyDatum];
                    }
                    else
                    {
                        oUmsatzFil = new AI_MobileApp_Umsatz(Filiale, strJahr, strMonat, "", "");
                    }
                    Antwort_Anfrage_UMSATZ_JAHR_Monat_Filiale oFiliale = new Antwort_Anfrage_UMSATZ_JAHR_Monat_Filiale();
                    oFiliale.Filiale = bFilialeMitKurztext ? getFilialeMitKurztext(Filiale) : Filiale;
                    oFiliale.FilName = getFilialName(Filiale, oAppSettings.UmsatzFilialName);
                    if (m_iAppVersion == 1)
                    {
                        oFiliale.RealUms[0] = formatPreis(oUmsatzFil.Umsatz_Summe);
                        oFiliale.RealUms[1] = oUmsatzFil.Umsatz_Anzahl.ToString();
                        oFiliale.VJUms[0] = formatPreis(oUmsatzFil.Umsatz_SummeVJ);
                        oFiliale.VJUms[1] = oUmsatzFil.Umsatz_AnzahlVJ.ToString();
                    }
                    else
                    {
                        oFiliale.RealUms[0] = Math.Round(oUmsatzFil.Umsatz_Summe, 2);
                        oFiliale.RealUms[1] = oUmsatzFil.Umsatz_Anzahl;
                        oFiliale.VJUms[0] = Math.Round(oUmsatzFil.Umsatz_SummeVJ, 2);
                        oFiliale.VJUms[1] = oUmsatzFil.Umsatz_AnzahlVJ;
                    }
                    listFiliale.Add(oFiliale);
                }
                // Each month becomes a JSON object with one property, the month label such as
                // "Mrz" plus year, holding the branch list as an array.
                JObject oLine = new JObject(new JProperty(string.Format("{0} {1}", strMonat2, strJahr), JArray.FromObject(listFiliale)));
                oAntwort.FilialeUmsatz.Add(oLine);
            }
        }
        #endregion UmsatzJahr
        #region UmsatzMonat
        /// <summary>
        /// Daily sales over one month, newest day first, for the company and for branches that have
        /// data on that day, each compared with a weekday-aligned previous-year period.
        /// </summary>
        public static void holeUmsatz(string strUser, Anfrage_UMSATZ oAnfrage, out Antwort_Anfrage_UMSATZ_MONAT oAntwort)
        {
            string strEigeneFiliale = AI_Einstellungen.SumZeiFIL();
            bool bFilialeMitKurztext = MiroRoNET.GetIni("Allgemein", "FilialeMitKurztext", "0", getIniDatei()) == "1";

            string strKeyDatum;
            AI_MobileApp_AppSettings oAppSettings = new AI_MobileApp_AppSettings(AI_MobileApp_AppSettings.getAppId(strUser));
            bool bVergleichszeitraumHIS = oAppSettings.UmsatzVergleichszeitraumHIS;
            List<string> listFilialen = getFilialen_AppId_Umsatz(oAppSettings);

            // The request date is parsed like the daily answer but without removing a leading
            // prefix; when parsing fails, the period starts on the first of the current month.
            int idx = oAnfrage.datum.IndexOf(".");
            int idx2 = oAnfrage.datum.LastIndexOf(".");
            // A parsed date is used as the start as it is, so a mid-month date starts the period
            // on that day.
            DateTime dtDatumVon = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1);
            if (idx > 0 && idx2 > idx)
            {
                try
                {
                    dtDatumVon = new DateTime(Convert.ToInt32(oAnfrage.datum.Substring(idx2 + 1)), Convert.ToInt32(oAnfrage.datum.Substring(idx + 1, idx2 - idx - 1)), Convert.ToInt32(oAnfrage.datum.Substring(0, idx)));
                }
                catch
                {
                }
            }
            DateTime dtDatumBis;
            // For the current month the period ends now; for any other month it ends one month
            // after the start minus one day, so a start on the 1st of a 30-day month ends on the
            // 30th.
            if (dtDatumVon.Year == DateTime.Now.Year && dtDatumVon.Month == DateTime.Now.Month)
            {
                dtDatumBis = DateTime.Now;
            }
            else
            {
                dtDatumBis = dtDatumVon.AddMonths(1).AddDays(-1);
            }

            // The previous-year start is weekday-aligned through getDatumVJ using the user's
            // comparison setting.
            DateTime dtDatumVonVJ = getDatumVJ(dtDatumVon, bVergleichszeitraumHIS);

            // The previous-year end keeps the same length as the current period: a period from the
            // 1st to the 15th spans 14 days, so the comparison ends 14 days after its aligned
            // start.
            DateTime dtDatumBisVJ = dtDatumVonVJ.AddDays((dtDatumBis.Date - dtDatumVon.Date).Days);

            bool bHasOutputSpalten = true;
            bool bAusBuchungsdatum = false;
            bool bGruppenpreise = true;
            EMobileApp_Umsatz_Modus iModus = EMobileApp_Umsatz_Modus.Monatsumsatz;
            AI_WaitForm oWaitForm = null;
            SortedList<string, AI_MobileApp_Umsatz> listMobileApp_Umsatz = AI_MobileApp_Umsatz.ermittleMobileApp_Umsatz(
                                            dtDatumVon, dtDatumBis,
                                            dtDatumVonVJ, dtDatumBisVJ,
                                            listFilialen,
                                            bHasOutputSpalten,
                                            bAusBuchungsdatum,
                                            bGruppenpreise,
                                            iModus,
                                            ref oWaitForm
                                            );
            oAntwort = new Antwort_Anfrage_UMSATZ_MONAT();
            oAntwort.Waehrung = getWaehrung("");
            // Days are walked backwards from the end date to the start date, so the first entry is
            // the latest day.
            for (DateTime dt = dtDatumBis.Date; dt.Date >= dtDatumVon.Date; dt = dt.AddDays(-1))
            {
                string strJahr = string.Format("{0:D04}", dt.Year);
                string strMonat = string.Format("{0:D02}", dt.Month);
                string strTag = string.Format("{0:D02}", dt.Day);

                Antwort_Anfrage_UMSATZ_MONAT_Datum oDatum = new Antwort_Anfrage_UMSATZ_MONAT_Datum();
                oDatum.Datum = dt.ToString("ddd dd.MM.yyyy", new System.Globalization.CultureInfo("de-DE"));

                // Company values come from the key of the own branch and are always present, with
                // zeros when no data exists.
                strKeyDatum = AI_MobileApp_Umsatz.getKey(EMobileApp_Umsatz_Modus.Monatsumsatz, strEigeneFiliale, strJahr, strMonat, strTag, "");
                AI_MobileApp_Umsatz oUmsatz;
                if (listMobileApp_Umsatz.ContainsKey(strKeyDatum))
                {
                    oUmsatz = listMobileApp_Umsatz[strKeyDatum];
                }
                else
                {
                    oUmsatz = new AI_MobileApp_Umsatz(strEigeneFiliale, strJahr, strMonat, strTag, "");
                }

                if (m_iAppVersion == 1)
                {
                    oDatum.UnRealUms[0] = formatPreis(oUmsatz.Umsatz_Summe);
                    oDatum.UnRealUms[1] = oUmsatz.Umsatz_Anzahl.ToString();
                    oDatum.UnVJUms[0] = formatPreis(oUmsatz.Umsatz_SummeVJ);
                    oDatum.UnVJUms[1] = oUmsatz.Umsatz_AnzahlVJ.ToString();
                }
                else
                {
                    oDatum.UnRealUms[0] = Math.Round(oUmsatz.Umsatz_Summe, 2);
                    oDatum.UnRealUms[1] = oUmsatz.Umsatz_Anzahl;
                    oDatum.UnVJUms[0] = Math.Round(oUmsatz.Umsatz_SummeVJ, 2);
                    oDatum.UnVJUms[1] = oUmsatz.Umsatz_AnzahlVJ;
                }

                // Unlike the year answer, a branch appears for a day only when the aggregation
                // produced a key for it on that day.
                foreach (string Filiale in listFilialen)
                {
                    strKeyDatum = AI_MobileApp_Umsatz.getKey(EMobileApp_Umsatz_Modus.Monatsumsatz, Filiale, strJahr, strMonat, strTag, "");
                    if (listMobileApp_Umsatz.ContainsKey(strKeyDatum))
                    {
                        oUmsatz = listMobileApp_Umsatz[strKeyDatum];
                        Antwort_Anfrage_UMSATZ_MONAT_Datum_Filiale oFiliale = new Antwort_Anfrage_UMSATZ_MONAT_Datum_Filiale();
                        oFiliale.Filiale = bFilialeMitKurztext ? getFilialeMitKurztext(Filiale) : Filiale;
                        oFiliale.FilName = getFilialName(Filiale, oAppSettings.UmsatzFilialName);
                        if (m_iAppVersion == 1)
                        {
                            oFiliale.RealUms[0] = formatPreis(oUmsatz.Umsatz_Summe);
                            oFiliale.RealUms[1] = oUmsatz.Umsatz_Anzahl.ToString();
                            oFiliale.VJUms[0] = formatPreis(oUmsatz.Umsatz_SummeVJ);
                            oFiliale.VJUms[1] = oUmsatz.Umsatz_AnzahlVJ.ToString();
                        }
                        else
                        {
                            oFiliale.RealUms[0] = Math.Round(oUmsatz.Umsatz_Summe, 2);
                            oFiliale.RealUms[1] = oUmsatz.Umsatz_Anzahl;
                            oFiliale.VJUms[0] = Math.Round(oUmsatz.Umsatz_SummeVJ, 2);
                            oFiliale.VJUms[1] = oUmsatz.Umsatz_AnzahlVJ;
                        }
                        oDatum.FilialeUms.Add(oFiliale);
                    }
                }

                oAntwort.Monatsumsatz.Add(oDatum);
            }
        }
        #endregion UmsatzMonat

        /// <summary>
        /// Branches allowed for article queries, using the article settings of the app.
        /// </summary>
        private static List<string> getFilialen_AppId_Artikel(AI_MobileApp_AppSettings oAppSettings)
        {
            return getFilialen_AppId(oAppSettings, false);
        }
        /// <summary>
        /// Branches allowed for sales queries, using the sales settings of the app.
        /// </summary>
        private static List<string> getFilialen_AppId_Umsatz(AI_MobileApp_AppSettings oAppSettings)
        {
            return getFilialen_AppId(oAppSettings, true);
        }
        /// <summary>
        /// Applies the branch display mode of the settings: all branches, only those in the
        /// configured branch group, or all branches except those in the group.
        /// </summary>
        private static List<string> getFilialen_AppId(AI_MobileApp_AppSettings oAppSettings, bool bUmsatz)
        {
            string strFilialNr;
            List<string> listFilialen = new List<string>();

            AI_MobileApp_AppSettings.EMobileApp_Filialanzeige iFilialanzeige = bUmsatz ?
                                                                             oAppSettings.UmsatzFilialanzeige :
                                                                             oAppSettings.ArtikelFilialanzeige;
            List<string> listFilialen_Gruppe = new List<string>();
            // For the mode Alle the group list stays empty and bWhitelist is false, so the test
            // below lets every branch through.
            bool bWhitelist = iFilialanzeige == AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.Whitelist;

            if (iFilialanzeige != AI_MobileApp_AppSettings.EMobileApp_Filialanzeige.Alle)
            {
                string strFilialgruppe = bUmsatz ?
                                         oAppSettings.UmsatzFilialgruppe :
                                         oAppSettings.ArtikelFilialgruppe;
                using (DBDatei db = new DBDatei("FGRUPFIL"))
                {
                    if (db.isValid() && db.select("FGRUPFIL") == DBCode.__r4success)
                    {
                        // Group members are read from the FGRUPFIL table starting at the group
                        // name, as long as the NAME column still equals it; empty and repeated
                        // branch numbers are left out.
                        db.HISSeek(strFilialgruppe);
                        while (db.GetTrim("NAME") == strFilialgruppe)
                        {
                            strFilialNr = db.GetTrim("FILIALE");
                            if (strFilialNr != string.Empty && !listFilialen_Gruppe.Contains(strFilialNr))
                            {
                                listFilialen_Gruppe.Add(strFilialNr);
                            }
                            db.HISSkip();
                        }
                    }
                    if (db.isValid())
                    {
                        db.close();
                    }
                }
            }

            // The result follows the order of the branch list, holds trimmed, non-empty and unique
            // numbers, and may be empty when a whitelist group has no members.
            foreach (AI_Filiale oFiliale in AI_Filiale.getObjList())
            {
                strFilialNr = oFiliale.getNummer().Trim();
                if (strFilialNr != String.Empty && !listFilialen.Contains(strFilialNr))
                {
                    // In whitelist mode a branch must be in the group, otherwise it must not be in
                    // it.
                    if ((bWhitelist && listFilialen_Gruppe.Contains(strFilialNr)) ||
                         (!bWhitelist && !listFilialen_Gruppe.Contains(strFilialNr)))
                    {
                        listFilialen.Add(strFilialNr);
                    }
                }
            }

            return listFilialen;
        }
        /// <summary>
        /// Returns the previous-year day that falls on the same weekday. Example: a Wednesday's
        /// date one year earlier is usually a Tuesday, so one day is added; across a leap day the
        /// shift is two days.
        /// </summary>
        public static DateTime getDatumVJ(DateTime dtDatum, bool bVergleichszeitraumHIS)
        {
            DateTime dtDatumReturn = dtDatum.AddYears(-1);
            // The loop only moves forward, at most six days, until the weekday matches.
            while (dtDatumReturn.DayOfWeek != dtDatum.DayOfWeek)
            {
                dtDatumReturn = dtDatumReturn.AddDays(1);
            }
            // When the forward shift lands in a later calendar week than the original date, it
            // moves back seven days, unless the comparison setting asks to keep the forward
            // result.
            if (Kalenderwoche(dtDatumReturn) > Kalenderwoche(dtDatum) && !bVergleichszeitraumHIS)
            {
                dtDatumReturn = dtDatumReturn.AddDays(-7);
            }
            return dtDatumReturn;
        }

        /// <summary>
        /// Calendar week under the current culture's week rule and first day of the week, so
        /// results depend on the machine's regional settings.
        /// </summary>
        private static int Kalenderwoche(DateTime dtDatum)
        {
            System.Globalization.DateTimeFormatInfo dateTimeFormatInfo = System.Globalization.DateTimeFormatInfo.CurrentInfo;
            return dateTimeFormatInfo.Calendar.GetWeekOfYear(dtDatum, dateTimeFormatInfo.CalendarWeekRule, dateTimeFormatInfo.FirstDayOfWeek);
        }
        /// <summary>
        /// Formats with two decimals using the current culture's separator, so 12.5 becomes "12.50"
        /// or "12,50" depending on the regional settings.
        /// </summary>
        private static string formatPreis(double dPreis)
        {
            return string.Format("{0:0.00}", dPreis);
        }

        /// <summary>
        /// Refreshes the stored sales for all branches over the last iTage days; branch numbers are
        /// added untrimmed, only the emptiness check trims.
        /// </summary>
        public static void UmsatzdatenAufbereiten(int iTage)
        {
            List<string> listFilialen = new List<string>();
            foreach (AI_Filiale oFiliale in AI_Filiale.getObjList())
            {
                string strFilialNr = oFiliale.getNummer();
                if (strFilialNr.Trim() != string.Empty && !listFilialen.Contains(strFilialNr))
                {
                    listFilialen.Add(strFilialNr);
                }
            }
            UmsatzdatenAufbereiten(iTage, listFilialen);
        }
        public static void UmsatzdatenAufbereiten(int iTage, List<string> listFilialen)
        {
            // The period runs from midnight iTage days ago up to today, so iTage 7 covers eight
            // calendar days including today.
            DateTime dtDatumVon = DateTime.Now.AddDays(-1 * iTage).Date;
            DateTime dtDatumBis = DateTime.Now.Date;
            UmsatzdatenAufbereiten(dtDatumVon, dtDatumBis, listFilialen);
        }
        /// <summary>
        /// Synchronises the sales table with freshly calculated daily totals for the given period
        /// and branches, in three steps shown in a progress window: update existing rows, append
        /// missing ones, delete rows without a calculated counterpart.
        /// </summary>
        public static void UmsatzdatenAufbereiten(DateTime dtDatumVon, DateTime dtDatumBis, List<string> listFilialen)
        {
            string strEigeneFiliale = AI_Einstellungen.SumZeiFIL();

            bool bHasOutputSpalten = false;
            bool bAusBuchungsdatum = true;
            // Day mode, by booking date, without group prices; the comparison dates are set to the
            // maximum date so no previous-year values are needed.
            bool bGruppenpreise = false;
            EMobileApp_Umsatz_Modus iModus = EMobileApp_Umsatz_Modus.Monatsumsatz;
            AI_WaitForm oWaitForm = new AI_WaitForm(null, true, false);
            oWaitForm.TitelText = "Pelleno Retail Mobile: Umsatzdaten aufbereiten";
            string strInfo = string.Format("Start {0} um {1}", DateTime.Now.ToLongDateString(), DateTime.Now.ToLongTimeString());
            if (DBCode.GetSCHUH().StartsWith(@"\\"))
            {
                strInfo = string.Format(@"{0}{1}{2}", strInfo, "\r\n", DBCode.GetSCHUH());
            }
            oWaitForm.InfoText = strInfo;
            oWaitForm.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            oWaitForm.Show();
            // The calculated totals are keyed by branch and date; keys that are matched by table
            // rows below are removed, so whatever remains afterwards needs a new row.
            SortedList<string, AI_MobileApp_Umsatz> listMobileApp_Umsatz = AI_MobileApp_Umsatz.ermittleMobileApp_Umsatz(
                                            dtDatumVon, dtDatumBis,
                                            DateTime.MaxValue, DateTime.MaxValue,
                                            listFilialen,
                                            bHasOutputSpalten,
                                            bAusBuchungsdatum,
                                            bGruppenpreise,
                                            iModus,
                                            ref oWaitForm
                                            );

            string strDatumVon = dtDatumVon.ToString("yyyyMMdd");
            string strDatumBis = dtDatumBis.ToString("yyyyMMdd");
            // All three steps use the same open table, so the record numbers collected in step 1
            // are still valid in step 3.
            using (DBDatei db = new DBDatei("BRM_UMS"))
            {
                if (db.isValid() && db.select("BRM_UMS") == DBCode.__r4success)
                {
                    string strFilialeTMP;
                    string strJahr, strMonat, strTag;
                    string strDatumTMP;
                    string strStunde = "";
                    double umsatz;
                    int umsatz_anzahl;
                    string strKeyDatum;
                    // Automatic change stamping is switched off here; SchreibeAZ is called
                    // explicitly after each write.
                    db.SetAutoAZ(false);
                    // Step 1 advances the progress once per distinct date, so the range is the
                    // number of days in the period plus one.
                    oWaitForm.setRange(0, (int)(dtDatumBis - dtDatumVon).TotalDays + 1, 1);
                    oWaitForm.Value = oWaitForm.Minimum;
                    strDatumTMP = "";
                    List<int> listCounter = new List<int>();
                    // The walk starts at the first row for the start date and runs while the
                    // combined date text yyyyMMdd is not greater than the end date and the table
                    // is not at end of file.
                    db.HISSeek(strDatumVon);
                    while (string.Compare(db.GetStr("JAHR") + db.GetStr("MONAT") + db.GetStr("TAG"), strDatumBis) <= 0 && !db.eof())
                    {
                        if (db.GetStr("JAHR") + db.GetStr("MONAT") + db.GetStr("TAG") != strDatumTMP)
                        {
                            strDatumTMP = db.GetStr("JAHR") + db.GetStr("MONAT") + db.GetStr("TAG");
                            oWaitForm.MeldText = string.Format("Schreibe Umsatzdaten: Schritt 1/3: Aktualisierung\r\nDatum: {0}.{1}.{2}", strDatumTMP.Substring(6, 2), strDatumTMP.Substring(4, 2), strDatumTMP.Substring(0, 4));
                            oWaitForm.stepIt();
                        }
                        strFilialeTMP = db.GetStr("FILIALE");
                        // Rows of branches outside the list are passed over without touching them.
                        if (!listFilialen.Contains(strFilialeTMP))
                        {
                            db.skip();
                            continue;
                        }
                        strJahr = db.GetStr("JAHR");
                        strMonat = db.GetStr("MONAT");
                        strTag = db.GetStr("TAG");
                        strKeyDatum = AI_MobileApp_Umsatz.getKey(iModus, strFilialeTMP, strJahr, strMonat, strTag, strStunde);
                        // A row whose key has no calculated total gets zero values and its record
                        // number is noted for deletion in step 3. If two rows share a key, the
                        // first takes the values and removes the key, so the later one is zeroed
                        // and deleted.
                        if (listMobileApp_Umsatz.ContainsKey(strKeyDatum))
                        {
                            umsatz = Math.Round(listMobileApp_Umsatz[strKeyDatum].Umsatz_Summe, 2);
                            umsatz_anzahl = listMobileApp_Umsatz[strKeyDatum].Umsatz_Anzahl;
                        }
                        else
                        {
                            umsatz = 0;
                            umsatz_anzahl = 0;
                            listCounter.Add((int)db.recNo());
                        }
                        // A row is only locked and written when its count or rounded amount
                        // differs from the calculated one; a row that cannot be locked keeps its
                        // old values.
                        if (umsatz_anzahl != db.GetInt("MENGE") || umsatz != db.GetDouble("VKIST"))
                        {
                            if (db.HISLock())
                            {
                                db.Put("VKIST", umsatz);
                                db.Put("MENGE", umsatz_anzahl);
                                db.SchreibeAZ();
                                db.unlock();
                            }
                        }
                        // Removing the matched key keeps it out of step 2, so no row is appended
                        // twice.
                        listMobileApp_Umsatz.Remove(strKeyDatum);
                        db.HISSkip();
                    }
                    // Step 2 appends rows for the keys not matched in step 1, one progress step
                    // each.
                    oWaitForm.setRange(0, listMobileApp_Umsatz.Count + 1, 1);
                    oWaitForm.Value = oWaitForm.Minimum;
                    oWaitForm.MeldText = "Schreibe Umsatzdaten: Schritt 2/3: Neuanlage";
                    foreach (var oItem in listMobileApp_Umsatz)
                    {
                        oWaitForm.stepIt();
                        // Totals for the own branch and totals with zero count and zero amount are
                        // never appended.
                        if (oItem.Value.Filiale != strEigeneFiliale)
                        {
                            if (oItem.Value.Umsatz_Anzahl != 0 || oItem.Value.Umsatz_Summe != 0)
                            {
                                if (db.NeuAppend() == DBCode.__r4success)
                                {
                                    db.HISLock();
                                    db.Put("FILIALE", oItem.Value.Filiale);
                                    db.Put("JAHR", oItem.Value.Jahr);
                                    db.Put("MONAT", oItem.Value.Monat);
                                    db.Put("TAG", oItem.Value.Tag);
                                    db.Put("STUNDE", oItem.Value.Stunde);
                                    db.Put("VKIST", oItem.Value.Umsatz_Summe);
                                    db.Put("MENGE", oItem.Value.Umsatz_Anzahl);
                                    db.SchreibeAZ();
                                    db.unlock();
                                }
                            }
                        }
                    }
                    // Step 3 deletes the rows noted in step 1 by record number, after the index
                    // walk is finished.
                    oWaitForm.setRange(0, listCounter.Count + 1, 1);
                    oWaitForm.Value = oWaitForm.Minimum;
                    oWaitForm.MeldText = "Schreibe Umsatzdaten: Schritt 3/3: Löschen";
                    foreach (int strKey in listCounter)
                    {
                        oWaitForm.stepIt();
                        db.go(strKey);
                        db.HISLock();
                        db.LoeschSatz();
                        db.unlock();
                    }
                }
                if (db.isValid())
                {
                    db.close();
                }
            }
            oWaitForm.Close();
            oWaitForm.Dispose();
        }

        /// <summary>
        /// Stores pictures uploaded from the app. Each picture names its article in one of three
        /// number modes and gets one result entry in the response; pictures whose article cannot be
        /// resolved go to the pool directory under their file name.
        /// </summary>
        public static void Bilderupload(string strUser, Anfrage_BILDERUPLOAD oAnfrage, out Antwort_Anfrage_BILDERUPLOAD oAntwort)
        {
            oAntwort = new Antwort_Anfrage_BILDERUPLOAD();
            AI_MobileApp_BilderuploadSettings oSettings = new AI_MobileApp_BilderuploadSettings();
            string strDebugLog = getDebugDatei();

            // When the article table cannot be opened, no picture is processed and the response
            // contains no entries.
            using (DBDatei dbArtikel = new DBDatei("ARTIKEL"))
            {
                int iReturn = 0;
                if (dbArtikel.isValid())
                {
                    string strArtikelNr;
                    string strIArtNr;
                    string strSuccessMsg;
                    string strErrorMsg;
                    string strException;
                    for (int i = 0; i < oAnfrage.bilder.Count; i++)
                    {
                        iReturn = 0;
                        strArtikelNr = "";
                        strIArtNr = "";
                        strSuccessMsg = "";
                        strErrorMsg = "";
                        strException = "";
                        Anfrage_BILDERUPLOAD_Bild oAnfrage_Bild = oAnfrage.bilder[i];
                        bool bError = false;
                        // Mode "artnr": the number must be as long as the count of '#'
                        // placeholders in the article number mask; for a mask "###-###" that is 6.
                        // It is then looked up in the ARTNR index by exact match.
                        if (oAnfrage_Bild.nrmodus == "artnr")
                        {
                            strArtikelNr = oAnfrage_Bild.nr;
                            int iMaskenlängeOhneTrenner;
                            using (AI_Einstellungen ose = new AI_Einstellungen())
                            {
                                string strMaske = ose.getArtikelMaske();
                                // The mask length without separators is the mask length minus the
                                // length after all '#' are removed.
                                iMaskenlängeOhneTrenner = strMaske.Length - strMaske.Replace("#", "").Length;
                            }
                            if (strArtikelNr.Length == iMaskenlängeOhneTrenner)
                            {
                                dbArtikel.select("ARTNR");
                                if (dbArtikel.HISHartSeek(strArtikelNr) == DBCode.__r4success)
                                {
                                    strIArtNr = dbArtikel.GetStr("IARTNR");
                                    iReturn = Bilderupload_setzeBild(ref oAnfrage_Bild,
                                                                     strIArtNr,
                                                                     oSettings.Modus,
                                                                     oSettings.Bildpool,
                                                                     ref strException,
                                                                     strUser,
                                                                     strDebugLog);
                                    // Result codes from Bilderupload_setzeBild: 0 stored in the
                                    // pool because the article already had a picture, 1 newly
                                    // assigned, 2 replaced, 3 not stored, anything else failed.
                                    // Only 1 and 2 set the article's picture flag.
                                    switch (iReturn)
                                    {
                                        case 0:
                                            strErrorMsg = "Artikel hat schon ein Bild. Neues Bild wurde in Bildpool gespeichert.";
                                            break;
                                        case 1:
                                        case 2:
                                            if (dbArtikel.HISLock())
                                            {
                                                dbArtikel.Put("BILD", true);
                                                dbArtikel.unlock();
                                            }
                                            break;
                                        case 3:
                                            strErrorMsg = "Artikel hat schon ein Bild. Neues Bild wurde nicht gespeichert.";
                                            break;
                                        default:
                                            strErrorMsg = string.Format("Fehler bei Speichern des Bildes: {0}", strException);
                                            break;
                                    }
                                    // An entry counts as successful exactly when no message was
                                    // set, which among the result codes happens only for 1 and 2.
                                    Bilderupload_setzeAntwort(ref oAntwort, ref oAnfrage_Bild, strErrorMsg == string.Empty, strErrorMsg);
                                }
                                else
                                {
                                    strErrorMsg = "Nr unbekannt";
                                    bError = true;
                                }
                            }
                            else
                            {
                                strErrorMsg = "Nr hat falsche Länge";
                                bError = true;
                            }
                        }
                        else if (oAnfrage_Bild.nrmodus == "internartnr")
                        {
                            // Mode "internartnr": the number must have six characters and is
                            // looked up in the internal number index.
                            strArtikelNr = oAnfrage_Bild.nr;
                            if (strArtikelNr.Length == 6)
                            {
                                dbArtikel.select("ARTIKEL");
                                if (dbArtikel.HISSeek(strArtikelNr) == DBCode.__r4success)
                                {
                                    strIArtNr = dbArtikel.GetStr("IARTNR");
                                    iReturn = Bilderupload_setzeBild(ref oAnfrage_Bild,
                                                                     strIArtNr,
                                                                     oSettings.Modus,
                                                                     oSettings.Bildpool,
                                                                     ref strException,
                                                                     strUser,
                                                                     strDebugLog);
                                    switch (iReturn)
                                    {
                                        case 0:
                                            strErrorMsg = "Artikel hat schon ein Bild. Neues Bild wurde in Bildpool gespeichert.";
                                            break;
                                        case 1:
                                        case 2:
                                            if (dbArtikel.HISLock())
                                            {
                                                dbArtikel.Put("BILD", true);
                                                dbArtikel.unlock();
                                            }
                                            break;
                                        case 3:
                                            strErrorMsg = "Artikel hat schon ein Bild. Neues Bild wurde nicht gespeichert.";
                                            break;
                                        default:
                                            strErrorMsg = string.Format("Fehler bei Speichern: {0}", strException);
                                            break;
                                    }
                                    Bilderupload_setzeAntwort(ref oAntwort, ref oAnfrage_Bild, strErrorMsg == string.Empty, strErrorMsg);
                                }
                                else
                                {
                                    strErrorMsg = "Nr unbekannt";
                                    bError = true;
                                }
                            }
                            else
                            {
                                strErrorMsg = "Nr hat falsche Länge";
                                bError = true;
                            }
                        }
                        else if (oAnfrage_Bild.nrmodus == "herstartnr")
                        {
                            // Mode "herstartnr": the manufacturer number is trimmed the database
                            // way and looked up by exact match; it is only accepted when exactly
                            // one article carries it.
                            strArtikelNr = oAnfrage_Bild.nr;
                            dbArtikel.select("ARTFAB");
                            if (dbArtikel.HISHartSeek(DBCode.fabtrim(strArtikelNr).Trim()) == DBCode.__r4success)
                            {
                                // Uniqueness is checked by stepping one row forward: if that is
                                // end of file or carries another manufacturer number, the match
                                // was the only one, and the cursor goes back to it.
                                dbArtikel.HISSkip();
                                // When the next row carries the same manufacturer number, the
                                // match is ambiguous and the picture goes to the pool with an
                                // error message.
                                if (dbArtikel.eof() || DBCode.fabtrim(dbArtikel.GetTrim("LIEF_NR")).Trim() != DBCode.fabtrim(strArtikelNr).Trim())
                                {
                                    dbArtikel.HISSkip(-1);
                                    strIArtNr = dbArtikel.GetStr("IARTNR");
                                    iReturn = Bilderupload_setzeBild(ref oAnfrage_Bild,
                                                                     strIArtNr,
                                                                     oSettings.Modus,
                                                                     oSettings.Bildpool,
                                                                     ref strException,
                                                                     strUser,
                                                                     strDebugLog);
                                    switch (iReturn)
                                    {
                                        case 0:
                                            strErrorMsg = "Artikel hat schon ein Bild. Neues Bild wurde in Bildpool gespeichert.";
                                            break;
                                        case 1:
                                        case 2:
                                            if (dbArtikel.HISLock())
                                            {
                                                dbArtikel.Put("BILD", true);
                                                dbArtikel.unlock();
                                            }
                                            break;
                                        case 3:
                                            strErrorMsg = "Artikel hat schon ein Bild. Neues Bild wurde nicht gespeichert.";
                                            break;
                                        default:
                                            strErrorMsg = string.Format("Fehler bei Speichern: {0}", strException);
                                            break;
                                    }
                                    Bilderupload_setzeAntwort(ref oAntwort, ref oAnfrage_Bild, strErrorMsg == string.Empty, strErrorMsg);
                                }
                                else
                                {
                                    strErrorMsg = "Nr mehrfach/uneindeutig";
                                    bError = true;
                                }
                            }
                            else
                            {
                                strErrorMsg = "Nr unbekannt";
                                bError = true;
                            }
                        }
                        else
                        {
                            bError = true;
                        }
                        // Unresolved pictures are passed with an empty internal number, which
                        // sends them straight to the pool. An unknown number mode sets no message,
                        // so a successful pool save reports success there, while the other cases
                        // report the resolution error.
                        if (bError)
                        {
                            iReturn = Bilderupload_setzeBild(ref oAnfrage_Bild,
                                                             "",
                                                             oSettings.Modus,
                                                             oSettings.Bildpool,
                                                             ref strException,
                                                             strUser,
                                                             strDebugLog);
                            // A pool save failure appends the exception text to the resolution
                            // message.
                            if (iReturn == 0)
                            {
                                Bilderupload_setzeAntwort(ref oAntwort, ref oAnfrage_Bild, strErrorMsg == string.Empty, strErrorMsg);
                            }
                            else
                            {
                                Bilderupload_setzeAntwort(ref oAntwort, ref oAnfrage_Bild, false, strErrorMsg + " " + strException);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Writes one uploaded picture and returns a result code: -1 when nothing succeeded, 0
        /// saved in the pool, 1 new picture, 2 replaced picture, 3 existing picture kept and upload
        /// discarded. strException receives the error text on failure.
        /// </summary>
        private static int Bilderupload_setzeBild(ref Anfrage_BILDERUPLOAD_Bild oAnfrage_Bild,
                                                  string strIArtNr,
                                                  AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus iModus,
                                                  string strBildpool,
                                                  ref string strException,
                                                  string strUser,
                                                  string strDebugLog)
        {
            int iReturn = -1;
            bool bUpdateBildpool = false;
            string strBildordner = DBCode.GetBILDER();
            bool bInsert = false;
            bool bTryWrite = false;
            // With an internal number the picture goes into the article's picture subfolder named
            // after its first three characters; without one it goes to the pool.
            if (strIArtNr != string.Empty)
            {
                strBildordner = Path.Combine(strBildordner, strIArtNr.Substring(0, 3));
                if (!Directory.Exists(strBildordner))
                {
                    Directory.CreateDirectory(strBildordner);
                    bInsert = true;
                }

                // Any file named after the internal number counts as an existing picture, whatever
                // its extension.
                string[] straFile = Directory.GetFiles(strBildordner, strIArtNr + ".*");
                if (straFile.Length == 0)
                {
                    bInsert = true;
                }
                else
                {
                    // The upload mode decides what happens to an existing picture: replace it, put
                    // the new one into the pool, or discard the upload.
                    switch (iModus)
                    {
                        // All existing files are deleted; the new picture is written when at least
                        // one delete succeeded, and if every delete fails nothing is written and
                        // -1 comes back.
                        case AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_DURCH_APPBILD_ERSETZEN:
                            foreach (string strFile in straFile)
                            {
                                try
                                {
                                    File.Delete(strFile);
                                    bTryWrite = true;
                                }
                                catch { }
                            }
                            break;
                        case AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_NICHT_ERSETZEN_APPBILD_IN_BILDPOOL:
                            bUpdateBildpool = true;
                            break;
                        case AI_MobileApp_BilderuploadSettings.EMobileApp_Bilderupload_Modus.HISBILD_NICHT_ERSETZEN_APPBILD_NICHT_SPEICHERN:
                            iReturn = 3;
                            break;
                    }
                }

                // The picture is always written as a .JPG file named after the internal number,
                // decoded from the base64 text of the request.
                if (bInsert || bTryWrite)
                {
                    try
                    {
                        File.WriteAllBytes(Path.Combine(strBildordner, strIArtNr + ".JPG"), Convert.FromBase64String(oAnfrage_Bild.image));
                        if (bInsert)
                        {
                            DBCode.Write_Prot(string.Format("User {0} / IArtNr {1}: Bild aus App neu zugewiesen", strUser, strIArtNr), strDebugLog, true);
                            iReturn = 1;
                        }
                        else
                        {
                            DBCode.Write_Prot(string.Format("User {0} / IArtNr {1}: Vorhandenes HIS-Bild durch Bild aus App ersetzt", strUser, strIArtNr), strDebugLog, true);
                            iReturn = 2;
                        }

                        // After a successful write, a pool file with the uploaded file name is
                        // removed when it exists, so the same picture does not stay in the pool as
                        // well.
                        if (strBildpool != string.Empty && Directory.Exists(strBildpool))
                        {
                            string strBildpoolDatei = getBildpoolDatei(strBildpool, oAnfrage_Bild.dateiname);
                            if (strBildpoolDatei != string.Empty && File.Exists(strBildpoolDatei))
                            {
                                try
                                {
                                    File.Delete(strBildpoolDatei);
                                }
                                catch { }
                            }
                        }

                        //Altes Bild im cache löschen
                        string strBildAlt = Path.Combine(DBCode.GetDBF(), "STAMP", strIArtNr.Substring(0, 3), strIArtNr + ".JPG");
                        // Deleting the cached copy makes holeArtikelbild rebuild it from the new
                        // picture on the next request.
                        if (File.Exists(strBildAlt))
                        {
                            try
                            {
                                File.Delete(strBildAlt);
                            }
                            catch { }
                        }
                    }
                    catch (Exception ex)
                    {
                        strException = "Fehler beim Speichern des Bildes in den HIS-Bilder-Ordner:\r\n" + ex.ToString();
                        DBCode.Write_Prot(string.Format("User {0} / IArtNr {1}: {2}", strUser, strIArtNr, strException), strDebugLog, true);
                    }
                }
            }
            else
            {
                bUpdateBildpool = true;
            }
            // The pool path is taken for unresolved pictures and for the mode that keeps existing
            // pictures; missing or invalid directories and file names end with -1 and a message in
            // strException.
            if (bUpdateBildpool)
            {
                if (strBildpool == string.Empty)
                {
                    strException = "Verzeichnis für Bildpool nicht eingetragen!";
                }
                else if (!Directory.Exists(strBildpool))
                {
                    strException = "Verzeichnis für Bildpool ist ungültig!";
                }
                else
                {
                    // The file name comes from the app and is checked by getBildpoolDatei so that
                    // it stays inside the pool directory; an empty result means the name was
                    // rejected.
                    string strBildpoolDatei = getBildpoolDatei(strBildpool, oAnfrage_Bild.dateiname);
                    if (strBildpoolDatei == string.Empty)
                    {
                        strException = "Dateiname für Bildpool ist ungültig!";
                    }
                    else
                    {
                        // An existing pool file of the same name is deleted first, and the picture
                        // is written fresh after that.
                        if (File.Exists(strBildpoolDatei))
                        {
                            try
                            {
                                File.Delete(strBildpoolDatei);
                            }
                            catch { }
                        }
                        try
                        {
                            File.WriteAllBytes(strBildpoolDatei, Convert.FromBase64String(oAnfrage_Bild.image));
                            iReturn = 0;
                        }
                        catch (Exception ex)
                        {
                            strException = "Fehler beim Speichern des Bildes in den Bildpool:\r\n" + ex.ToString();
                            DBCode.Write_Prot(string.Format("User {0} / Dateiname {1}: {2}", strUser, oAnfrage_Bild.dateiname, strException), strDebugLog, true);
                        }
                    }
                }
            }
            return iReturn;
        }
        /// <summary>
        /// Returns the full path of a pool file, or an empty string when the combined path resolves
        /// outside the pool directory. With pool C:\Pool, "a.jpg" gives C:\Pool\a.jpg, while
        /// "..\a.jpg" resolves to C:\a.jpg and is rejected.
        /// </summary>
        private static string getBildpoolDatei(string strBildpool, string strDateiname)
        {
            // The base path gets exactly one trailing separator, so a sibling folder such as
            // C:\Pool2 does not pass the prefix test for C:\Pool.
            string strBasis = Path.GetFullPath(strBildpool).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string strDatei = Path.GetFullPath(Path.Combine(strBildpool, strDateiname));
            // The prefix comparison ignores letter case, matching file paths on Windows.
            return strDatei.StartsWith(strBasis, StringComparison.OrdinalIgnoreCase) ? strDatei : "";
        }
        /// <summary>
        /// Adds a result entry that repeats the number mode, number and file name of the request
        /// together with the outcome and message.
        /// </summary>
        private static void Bilderupload_setzeAntwort(ref Antwort_Anfrage_BILDERUPLOAD oAntwort,
                                                        ref Anfrage_BILDERUPLOAD_Bild oAnfrage_Bild,
                                                        bool bSuccess,
                                                        string strMeldung)
        {
            oAntwort.bilder.Add(new Antwort_Anfrage_BILDERUPLOAD_Bild(bSuccess,
                                                                      oAnfrage_Bild.nrmodus,
                                                                      oAnfrage_Bild.nr,
                                                                      oAnfrage_Bild.dateiname,
                                                                      strMeldung));
        }

        /// <summary>
        /// Books stock transfers scanned in the app as outgoing register transfers from one branch
        /// to another, first inserting one record per article and size and then booking them
        /// article by article.
        /// </summary>
        public static void bucheWarenverschiebung(string strUser, Anfrage_WARENVERSCHIEBUNGEN oAnfrage, out Antwort_Anfrage_WARENVERSCHIEBUNGEN oAntwort)
        {
            oAntwort = new Antwort_Anfrage_WARENVERSCHIEBUNGEN();

            int iAppId = AI_MobileApp_AppSettings.getAppId(strUser);
            AI_MobileApp_AppSettings oSettings = new AI_MobileApp_AppSettings(iAppId);
            // Without a station number greater than zero in the app settings nothing is booked and
            // the response is returned as created.
            int iStationsNr = oSettings.StationsNr;
            if (iStationsNr <= 0)
            {
                return;
            }
            string strIArtNr;
            int iGroessenIndex;
            int iAnzahl;
            SortedList<string, SortedList<int, int>> listArtikel = new SortedList<string, SortedList<int, int>>();
            SortedList<string, List<string>> listKassenBelegNachrichtenNr = new SortedList<string, List<string>>();
            foreach (Anfrage_WARENVERSCHIEBUNG oWa in oAnfrage.warenverschiebungen)
            {
                string strBarcode = oWa.barcode;
                iAnzahl = oWa.anzahl;
                // Lines with zero or negative quantity are ignored.
                if (iAnzahl <= 0)
                {
                    continue;
                }
                // Only recognised barcodes count: the first six characters are the internal
                // article number and the rest is the numeric size index.
                strBarcode = AI_Artikel.PruefeBarcode(strBarcode);
                if (strBarcode != string.Empty)
                {
                    strIArtNr = strBarcode.Substring(0, 6);
                    iGroessenIndex = Convert.ToInt32(strBarcode.Substring(6));
                    if (!listArtikel.ContainsKey(strIArtNr))
                    {
                        listArtikel.Add(strIArtNr, new SortedList<int, int>());
                    }
                    if (!listArtikel[strIArtNr].ContainsKey(iGroessenIndex))
                    {
                        listArtikel[strIArtNr].Add(iGroessenIndex, 0);
                    }
                    // Quantities are summed per article and size, so scanning the same barcode
                    // with 1 and then 2 books one position with 3.
                    listArtikel[strIArtNr][iGroessenIndex] += iAnzahl;
                }
            }
            // When no line survives, the response reports failure and nothing is written.
            if (listArtikel.Count == 0)
            {
                oAntwort.success = false;
                return;
            }
            using (AI_KasseWV oWV = new AI_KasseWV())
            {
                using (DBDatei dbWV_Kopf = new DBDatei("WV_KOPF"))
                {
                    using (DBDatei dbWV_Pos = new DBDatei("WV_POS"))
                    {
                        using (DBDatei dbWVIMPKAS = new DBDatei("WVIMPKAS"))
                        {
                            // All three tables must open with their indexes; otherwise the method
                            // ends without booking.
                            if (dbWV_Kopf.isValid() && dbWV_Kopf.select("WV_KOPF") == DBCode.__r4success &&
                                dbWV_Pos.isValid() && dbWV_Pos.select("WV_POS") == DBCode.__r4success &&
                                dbWVIMPKAS.isValid() && dbWVIMPKAS.select("WVIMPKKN") == DBCode.__r4success)
                            {
                                DateTime dtNow = DateTime.Now;
                                string strImpDatum = dtNow.ToString("yyyyMMdd");
                                string strImpUhrzeit = dtNow.ToString("HHmmss");
                                // Builds a format string whose zero padding matches the width of
                                // the LAUFNR field, so with a three-character field size index 5
                                // becomes "005".
                                string strFormatLaufnr = string.Format("{{0:D0{0}}}", dbWVIMPKAS.GetStr("LAUFNR").Length);
                                string strWith3Zeros = string.Format("{0:D03}", iStationsNr);
                                string strWithTag = string.Format("{0:D03}", DateTime.Now.DayOfYear);
                                // The transfer number consists of the station number and the day
                                // of the year, each padded to three digits, followed by a time
                                // value padded to the VERSCHI_NR field width minus six.
                                string strFill = string.Format("{{0:D0{0}}}", dbWV_Kopf.GetStr("VERSCHI_NR").Length - 6);
                                // The time value is the hundredths of a second since midnight; for
                                // example 10:00:00.50 gives 3600050.
                                int iUhrzeit = Convert.ToInt32(((dtNow.Hour * 3600 * 100)) + (dtNow.Minute * 60 * 100) + (dtNow.Second * 100) + (dtNow.Millisecond / 10d));
                                string strVerschiebenr;
                                // The transfer document number combines the app id padded to three
                                // digits with the next number from the app settings padded to
                                // seven.
                                string strWVNr = string.Format("{0:D03}{1:D07}", iAppId, oSettings.getWVNaechsteNummer());
                                string strArt = AI_KasseWV.ART_Ausgang;
                                string strVonFil = oAnfrage.vonfil;
                                string strAnFil = oAnfrage.anfil;
                                foreach (var item in listArtikel)
                                {
                                    strIArtNr = item.Key;
                                    listKassenBelegNachrichtenNr.Add(strIArtNr, new List<string>());
                                    iUhrzeit = iUhrzeit + 1;
                                    // Each article gets its own transfer number; the time value is
                                    // increased before use, so two articles in the same call never
                                    // share a number.
                                    strVerschiebenr = strWith3Zeros + strWithTag + string.Format(strFill, iUhrzeit);
                                    // While a transfer header already exists for this article and
                                    // number, the time value is increased again until the
                                    // combination is free.
                                    while (dbWV_Kopf.HISSeek(strIArtNr + strVerschiebenr) == DBCode.__r4success)
                                    {
                                        iUhrzeit = iUhrzeit + 1;
                                        strVerschiebenr = strWith3Zeros + strWithTag + string.Format(strFill, iUhrzeit);
                                    }
                                    foreach (var subitem in item.Value)
                                    {
                                        iGroessenIndex = subitem.Key;
                                        iAnzahl = subitem.Value;
                                        string NachrichtenNr = "";
                                        // One record per size is inserted with the sending branch
                                        // given twice and the receiving branch once; only inserts
                                        // that return 0 and a message number are kept for booking.
                                        if (oWV.insert(ref NachrichtenNr,
                                                "BRM",
                                                strVerschiebenr,
                                                strWVNr,
                                                string.Format(strFormatLaufnr, iGroessenIndex),
                                                strIArtNr,
                                                "",
                                                strVonFil,
                                                strVonFil,
                                                strAnFil,
                                                iGroessenIndex,
                                                "",
                                                iAnzahl,
                                                0,
                                                strImpDatum,
                                                strImpUhrzeit,
                                                strArt,
                                                "",
                                                "") == 0)
                                        {
                                            if (NachrichtenNr != "")
                                            {
                                                listKassenBelegNachrichtenNr[strIArtNr].Add(NachrichtenNr);
                                            }
                                        }
                                    }
                                }
                                AI_Umlager oUmlager = null;
                                try
                                {
                                    // Booking runs per article over its collected message numbers;
                                    // the first message is loaded when it is not the one currently
                                    // loaded.
                                    oUmlager = new AI_Umlager();
                                    foreach (var listKasse in listKassenBelegNachrichtenNr)
                                    {
                                        List<string> strNachrichtenNr_TMP = listKasse.Value;
                                        List<string> strOutNachrichtenNr;
                                        if (strNachrichtenNr_TMP != null && strNachrichtenNr_TMP.Count > 0)
                                        {
                                            // The list shrinks until empty: when booking reports
                                            // no processed numbers the first one is dropped,
                                            // otherwise every reported number is removed.
                                            while (strNachrichtenNr_TMP.Count > 0)
                                            {
                                                strOutNachrichtenNr = null;
                                                if (oWV.getID() != strNachrichtenNr_TMP[0])
                                                {
                                                    oWV.load(strNachrichtenNr_TMP[0]);
                                                }
                                                // buchen receives the whole remaining list and
                                                // reports in its out list which message numbers it
                                                // processed.
                                                oWV.buchen(ref oUmlager, strNachrichtenNr_TMP, out strOutNachrichtenNr, DateTime.MinValue, true, true, true, false, false, false, true);
                                                if (strOutNachrichtenNr == null || strOutNachrichtenNr.Count == 0)
                                                {
                                                    strNachrichtenNr_TMP.RemoveAt(0);
                                                }
                                                else
                                                {
                                                    foreach (string strKey in strOutNachrichtenNr)
                                                    {
                                                        if (strNachrichtenNr_TMP.Contains(strKey))
                                                        {
                                                            strNachrichtenNr_TMP.Remove(strKey);
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    return;
                                }
                                catch (Exception ex)
                                {
                                    // Any exception while booking is written to the protocol and
                                    // the method then ends; the transfer object is disposed in
                                    // every case.
                                    DBCode.Write_Prot(ex.ToString());
                                }
                                finally
                                {
                                    if (oUmlager != null)
                                    {
                                        oUmlager.Dispose();
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the branch number followed by a space and the branch short text, or the number
        /// alone when the branch is not valid.
        /// </summary>
        private static string getFilialeMitKurztext(string strFilialNr)
        {
            string strKurztext = strFilialNr;
            using (AI_Filiale oFilialen = AI_Filiale.getObject(strFilialNr))
            {
                if (oFilialen.istGueltig())
                {
                    strKurztext = strKurztext + " " + oFilialen.getKurz().Trim();
                }
            }
            return strKurztext;
        }
        /// <summary>
        /// Builds the branch label the settings ask for: number, short name, name 1, or
        /// combinations of these.
        /// </summary>
        private static string getFilialName(string strFilialNr, AI_MobileApp_AppSettings.EMobileApp_FilialName iFilialName)
        {
            string strFilName = "";
            using (AI_Filiale oFilialen = AI_Filiale.getObject(strFilialNr))
            {
                if (oFilialen.istGueltig())
                {
                    switch (iFilialName)
                    {
                        case AI_MobileApp_AppSettings.EMobileApp_FilialName.FililalNr:
                            strFilName = "Fil " + " " + strFilialNr;
                            break;
                        case AI_MobileApp_AppSettings.EMobileApp_FilialName.NameKurz:
                            strFilName = oFilialen.getKurz().Trim();
                            break;
                        case AI_MobileApp_AppSettings.EMobileApp_FilialName.FililalNr_und_NameKurz:
                            strFilName = (strFilialNr + " " + oFilialen.getKurz().Trim()).Trim();
                            break;
                        case AI_MobileApp_AppSettings.EMobileApp_FilialName.Name1:
                            strFilName = oFilialen.getName1().Trim();
                            break;
                        case AI_MobileApp_AppSettings.EMobileApp_FilialName.FililalNr_und_Name1:
                            strFilName = (strFilialNr + " " + oFilialen.getName1().Trim()).Trim();
                            break;
                        case AI_MobileApp_AppSettings.EMobileApp_FilialName.Name1_und_Name2:
                            strFilName = (oFilialen.getName1().Trim() + " " + oFilialen.getName2().Trim()).Trim();
                            break;
                    }
                }
            }
            // An empty result, from an invalid branch or blank name fields, falls back to "Fil",
            // two spaces and the number, because both string pieces carry a space.
            return strFilName != string.Empty ? strFilName : "Fil " + " " + strFilialNr;
        }
        /// <summary>
        /// Finds the currency for a branch with three fallbacks: the branch's own currency, then
        /// its client's currency, then the global currency setting.
        /// </summary>
        private static string getWaehrung(string strFilialNr)
        {
            string strWaehrung = "";
            string strMandant = "";
            // An empty branch number skips the branch lookup, so the main client's currency is
            // used, as the central price and sales entries expect.
            if (strFilialNr != string.Empty)
            {
                using (AI_Filiale oFilialen = AI_Filiale.getObject(strFilialNr))
                {
                    if (oFilialen.istGueltig())
                    {
                        strWaehrung = oFilialen.getWaehrung().Trim();
                        strMandant = oFilialen.getMandant().Trim();
                    }
                }
            }
            // Without a branch currency the branch's client is used, or the main client when the
            // branch has none or was not found.
            if (strWaehrung == string.Empty)
            {
                if (strMandant == string.Empty)
                {
                    strMandant = AI_Mandant.getHauptMandant();
                }
                using (AI_Mandant oMandant = AI_Mandant.getObject(strMandant))
                {
                    if (oMandant.istGueltig())
                    {
                        strWaehrung = oMandant.getWaehrung().Trim();
                    }
                }
            }
            // The global setting is the last resort when neither branch nor client provides a
            // currency.
            if (strWaehrung == string.Empty)
            {
                strWaehrung = AI_Einstellungen.Waehrung.Trim();
            }
            return strWaehrung;
        }
    }
}
