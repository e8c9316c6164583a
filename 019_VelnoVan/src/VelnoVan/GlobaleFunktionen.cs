using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using MiroRo;
using MiroRo.Basisdaten;
using MiroRo.DrareFen;
using TaldeVik;

namespace VelnoVan
{
    /// <summary>
    /// Functions the shop, marketplace and SPoCC exports and the feed importers share: INI and
    /// debug paths, the change checks over the movement tables, the feed mappings (OR_* tables),
    /// sales figures, price actions and small helpers.
    /// </summary>
    public static class GlobaleFunktionen
    {
        #region Verkaufszahlen

        // iExportVerkauf
        public const int AI_EXPORTVERKAUF_FILIALE = 1;              // Summe der Bestandsfiliale
        public const int AI_EXPORTVERKAUF_GROESSE = 2;              // je Größe der Bestandsfiliale
        public const int AI_EXPORTVERKAUF_FILIALE_GROESSE = 3;      // je Filiale und Größe
        public const int AI_EXPORTVERKAUF_FILIALE_GESAMT = 4;       // je Filiale, Summe

        /// <summary>
        /// Sales and returns of one article in one branch and size (size 0: all sizes).
        /// </summary>
        public class VKWerte
        {
            public int m_iMengeGesamt;
            public double m_dVKist;
            public int m_iMengeGesamt_Verkauf;
            public double m_dVKist_Verkauf;
            public int m_iMengeGesamt_Ruecknahme;
            public double m_dVKist_Ruecknahme;
        }

        #endregion

        #region INI- und Debug-Dateien

        /// <summary>
        /// Daily log of a shop: &lt;N_SCHUH&gt;Debug/HisIShop/HisIShop_&lt;shop&gt;_&lt;yyyyMMdd&gt;.txt.
        /// </summary>
        public static string getDebugDatei(string strIShopNr)
        {
            string pfad = DBCode.GetSCHUH() + "Debug";
            if (!Directory.Exists(pfad)) Directory.CreateDirectory(pfad);
            pfad = pfad + Path.DirectorySeparatorChar + "HisIShop";
            if (!Directory.Exists(pfad)) Directory.CreateDirectory(pfad);
            pfad = pfad + Path.DirectorySeparatorChar;
            return string.Format("{0}HisIShop_{1}_{2}.txt", pfad, strIShopNr.Trim(), DateTime.Now.ToString("yyyyMMdd"));
        }

        /// <summary>
        /// The picture converter the picture jobs start as a process: WINSHOW32 on the search path,
        /// or the program [Einstellungen] WinShow32 of the global INI names.
        /// </summary>
        public static string WinShow32 => MiroRo.MiroRoNET.GetIniGlobal("Einstellungen", "WinShow32", "WINSHOW32");

        /// <summary>
        /// The shop settings: the given file, or HisIShop.ini in the working directory.
        /// </summary>
        public static string getIniDatei_HisIShop(string strIniDatei, string strDebugDatei = "")
        {
            return getIniDatei(strIniDatei, Path.Combine(Directory.GetCurrentDirectory(), "HisIShop.ini"), strDebugDatei);
        }

        /// <summary>
        /// The CSV export settings: the given file, or HisIShopCSV.ini in the working directory.
        /// </summary>
        public static string getIniDatei_HisIShopCSV(string strIniDatei, string strDebugDatei)
        {
            return getIniDatei(strIniDatei, Path.Combine(Directory.GetCurrentDirectory(), "HisIShopCSV.ini"), strDebugDatei);
        }

        /// <summary>
        /// The feed import settings ([DORRATOR], [TRADEBYTE]): the given file, or HisImport.ini in the user folder.
        /// </summary>
        public static string getIniDatei_HisImport(string strIniDatei, string strDebugDatei)
        {
            return getIniDatei(strIniDatei, Path.Combine(DBCode.GetUSER(), "HisImport.ini"), strDebugDatei);
        }

        /// <summary>
        /// The download time stamps of the feed imports: the given file, or HisImport_TimeStamp.ini in the user folder.
        /// </summary>
        public static string getIniDatei_HisImport_TimeStamp(string strIniDatei, string strDebugDatei)
        {
            return getIniDatei(strIniDatei, Path.Combine(DBCode.GetUSER(), "HisImport_TimeStamp.ini"), strDebugDatei);
        }

        /// <summary>
        /// The SPoCC export settings: the given file, or TorveRoExport.ini in the user folder.
        /// </summary>
        public static string getIniDatei_TorveRoExport(string strIniDatei, string strDebugDatei)
        {
            return getIniDatei(strIniDatei, Path.Combine(DBCode.GetUSER(), "TorveRoExport.ini"), strDebugDatei);
        }

        private static string getIniDatei(string strIniDatei, string strStandard, string strDebugDatei)
        {
            if (strIniDatei != null && strIniDatei.Trim() != string.Empty)
                return strIniDatei;
            if (strDebugDatei != null && strDebugDatei != string.Empty && !File.Exists(strStandard))
                DBCode.Write_Prot(string.Format("INI-Datei {0} nicht gefunden, es gelten die Standardwerte.", strStandard), strDebugDatei, true);
            return strStandard;
        }

        #endregion

        #region Fortschritt

        /// <summary>
        /// Gives the number of items per progress step, so that at most about 5000 steps are taken.
        /// </summary>
        public static int getWaitStep(int iAnzahlMax)
        {
            int iWaitStep = 1;
            if (iAnzahlMax > 5000)
            {
                iWaitStep = (int)Math.Ceiling(iAnzahlMax / 5000d);
            }
            return iWaitStep;
        }

        /// <summary>
        /// Advances the bar once every iWaitStep calls and then resets the counter.
        /// </summary>
        public static void WaitStepIt(ref HISForm.Tools.AI_WaitForm wait, int iWaitStep, ref int iWaitStepZaehler)
        {
            iWaitStepZaehler = iWaitStepZaehler + 1;
            if (iWaitStepZaehler == iWaitStep)
            {
                wait.stepIt();
                iWaitStepZaehler = 0;
            }
        }

        /// <summary>
        /// The step line of a wait window, e.g. "Schritt 2/4: Ermittle geänderte Artikel".
        /// </summary>
        public static string getWaitMeldText(int iSchritt, int iSchritte, string strText)
        {
            return string.Format("Schritt {0}/{1}: {2}", iSchritt, iSchritte, strText);
        }

        #endregion

        #region Hilfsfunktionen

        /// <summary>
        /// The change stamp (seconds since 1 Jan 1992, as DBDatei.GetAZ gives it) of a time
        /// yyyyMMdd[HHmm[ss]]; 0 for an empty or unreadable value.
        /// </summary>
        public static uint GetAZWert(string strZeitpunkt)
        {
            if (strZeitpunkt == null) return 0;
            string s = strZeitpunkt.Trim();
            if (s.Length < 8) return 0;
            s = s.Length >= 14 ? s.Substring(0, 14) : s.PadRight(14, '0');
            DateTime dt;
            if (!DateTime.TryParseExact(s, "yyyyMMddHHmmss", CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
                return 0;
            DateTime dtStart = new DateTime(1992, 1, 1);
            return dt <= dtStart ? 0 : (uint)(dt - dtStart).TotalSeconds;
        }

        /// <summary>
        /// A file name without the characters Windows refuses in one (each becomes '_').
        /// </summary>
        public static string GetSafeFilename(string strDateiname)
        {
            StringBuilder sb = new StringBuilder(strDateiname);
            foreach (char c in "\\/:*?\"<>|")
                sb.Replace(c, '_');
            foreach (char c in Path.GetInvalidFileNameChars())
                sb.Replace(c, '_');
            return sb.ToString();
        }

        /// <summary>
        /// Two-digit check number of a barcode base (ISO 7064 mod 97-10 over its digits).
        /// </summary>
        public static int berechPruefSumme(string strBarcode)
        {
            int iRest = 0;
            foreach (char c in strBarcode)
            {
                if (char.IsDigit(c))
                    iRest = (iRest * 10 + (c - '0')) % 97;
            }
            return 98 - (iRest * 100) % 97;
        }

        /// <summary>
        /// Log line for an article whose master data has no mapping; dictMeldung holds kind and
        /// feed value, strDatumZeit (yyyyMMddHHmmss) when the error was first recorded.
        /// </summary>
        public static string getTextStammdatenKeinMapping(string strArtikel, ref SortedList<string, string> dictMeldung, string strDatumZeit)
        {
            StringBuilder sb = new StringBuilder();
            foreach (KeyValuePair<string, string> kv in dictMeldung)
            {
                if (sb.Length > 0) sb.Append(", ");
                sb.AppendFormat("{0} \"{1}\"", kv.Key, kv.Value.Trim());
            }
            string strText = string.Format("Artikel {0} wird übersprungen, kein Mapping für {1}", strArtikel, sb.ToString());
            if (strDatumZeit != null && strDatumZeit.Trim() != string.Empty)
                strText += string.Format(" (Mapping-Fehler seit {0})", strDatumZeit.Trim());
            return strText;
        }

        /// <summary>
        /// Splits a supplier colour text into number and name: "123 schwarz" (also "123-schwarz",
        /// "123/schwarz") gives 123 and schwarz. Without a leading number, mode 0 takes the whole
        /// text as name and mode 1 (extended colour text, number required) gives none.
        /// </summary>
        public static void FarbeLieferant_Nummer_Name(string strFarbeLieferant, ref string strNummer, ref string strName, int iModus)
        {
            strNummer = "";
            strName = "";
            string s = (strFarbeLieferant ?? "").Trim();
            int i = 0;
            while (i < s.Length && char.IsDigit(s[i])) i++;
            if (i > 0 && (i == s.Length || " -/.;:_".IndexOf(s[i]) >= 0))
            {
                strNummer = s.Substring(0, i);
                strName = s.Substring(i).TrimStart(' ', '-', '/', '.', ';', ':', '_').Trim();
            }
            else if (iModus == 0)
            {
                strName = s;
            }
        }

        /// <summary>
        /// The colour in a factory description: its last word ("Pumps Leder schwarz" gives schwarz).
        /// </summary>
        public static void FarbeFabrikbezeichnung(string strFabrikbezeichnung, ref string strFarbName, int iModus)
        {
            strFarbName = "";
            string[] vstr = (strFabrikbezeichnung ?? "").Trim().Split(new char[] { ' ', '/', ',' }, StringSplitOptions.RemoveEmptyEntries);
            if (vstr.Length > 1)
                strFarbName = vstr[vstr.Length - 1];
        }

        /// <summary>
        /// Sends a mail through the shop mail route (AI_TradeX_Net.sendEmail); a failure is
        /// logged to strProtokolldatei.
        /// </summary>
        public static bool sendEmail(string strTo, string strCC, string strBCC, string strSubject, string strBody, string strAttachment, string strProtokolldatei)
        {
            return AI_TradeX_Net.sendEmail(strTo, strCC, strBCC, strSubject, strBody, strAttachment ?? "", false, strProtokolldatei ?? "");
        }

        #endregion

        #region Listen

        /// <summary>
        /// Counts the shop's articles in ISHOPART and, when slistIArtNrRecno is given, fills it with
        /// IArtNr and record number; with bDoppelteLoeschen a second record of the same article is
        /// deleted.
        /// </summary>
        public static int pruefeShopArtikel(string strIShopNr, bool bDoppelteLoeschen, ref HISForm.Tools.AI_WaitForm wait, ref SortedList<string, int> slistIArtNrRecno)
        {
            int iAnzahl = 0;
            using (DBDatei dbISHOPART = new DBDatei("ISHOPART"))
            {
                if (!dbISHOPART.isValid() || dbISHOPART.select("ISHOPAR2") != DBCode.__r4success)
                    return 0;
                SortedList<string, int> slistGesehen = new SortedList<string, int>();
                dbISHOPART.HISSeek(strIShopNr);
                while (!dbISHOPART.eof() && dbISHOPART.GetTrim("ISHOPNR") == strIShopNr.Trim())
                {
                    string strIArtNr = dbISHOPART.GetStr("IARTNR");
                    if (slistGesehen.ContainsKey(strIArtNr))
                    {
                        if (bDoppelteLoeschen && dbISHOPART.HISLock())
                        {
                            dbISHOPART.LoeschSatz();
                            dbISHOPART.unlock();
                        }
                    }
                    else
                    {
                        slistGesehen.Add(strIArtNr, dbISHOPART.recNo());
                        iAnzahl++;
                        if (slistIArtNrRecno != null)
                            slistIArtNrRecno.Add(strIArtNr, dbISHOPART.recNo());
                    }
                    dbISHOPART.HISSkip();
                }
                dbISHOPART.close();
            }
            return iAnzahl;
        }

        /// <summary>
        /// The stock branches of an article in a shop: listArtikelFilialen gets the article's own
        /// branches from ISHOPFIL, listBestandsFilialen those or, without any, the shop's branches.
        /// </summary>
        public static void getListenBestandsFilialen(ref DBDatei dbISHOPFIL, List<string> listShopFilialen, string strIArtNr, string strIShopNr,
            ref List<string> listArtikelFilialen, ref List<string> listBestandsFilialen)
        {
            listArtikelFilialen = new List<string>();
            if (dbISHOPFIL.HISSeek(strIArtNr + strIShopNr) == DBCode.__r4success)
            {
                while (!dbISHOPFIL.eof() && dbISHOPFIL.GetStr("IARTNR") == strIArtNr && dbISHOPFIL.GetTrim("ISHOPNR") == strIShopNr.Trim())
                {
                    if (!listArtikelFilialen.Contains(dbISHOPFIL.GetTrim("BESTANDFIL")))
                        listArtikelFilialen.Add(dbISHOPFIL.GetTrim("BESTANDFIL"));
                    dbISHOPFIL.HISSkip();
                }
            }
            listBestandsFilialen = new List<string>();
            foreach (string strFiliale in (listArtikelFilialen.Count > 0 ? listArtikelFilialen : listShopFilialen ?? new List<string>()))
                listBestandsFilialen.Add(strFiliale.Trim());
        }

        /// <summary>
        /// The size texts of the size runs named in strGroessengaenge ("1,5,7"), keyed by run
        /// number; the feed imports order an article's sizes by the first run holding all of them.
        /// </summary>
        public static void getListenGroessengangPruefung(string strGroessengaenge, int iMaxGroesse, ref SortedList<int, string[]> slistGroessengaenge)
        {
            if (slistGroessengaenge == null)
                slistGroessengaenge = new SortedList<int, string[]>();
            slistGroessengaenge.Clear();
            foreach (string strNr in (strGroessengaenge ?? "").Split(new char[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int iNr;
                if (!int.TryParse(strNr.Trim(), out iNr) || slistGroessengaenge.ContainsKey(iNr))
                    continue;
                List<string> listGroessen = new List<string>();
                using (AI_Groessen oGroessen = AI_Groessen.getObject(iNr))
                {
                    for (int i = 1; i <= iMaxGroesse; i++)
                    {
                        string strGroesse = oGroessen.getGroesse(i).Trim();
                        if (strGroesse != string.Empty)
                            listGroessen.Add(strGroesse);
                    }
                }
                slistGroessengaenge.Add(iNr, listGroessen.ToArray());
            }
        }

        /// <summary>
        /// The custom properties the marketplace keeps for itself ([DORRATOR]
        /// DORRATOR_CUSTPROPIDS in HisImport.ini, comma-separated).
        /// </summary>
        public static List<string> getListeDorraTorCustPropIDs()
        {
            List<string> listIDs = new List<string>();
            string strIDs = MiroRoNET.GetIni("DORRATOR", "DORRATOR_CUSTPROPIDS", "", getIniDatei_HisImport("", ""));
            foreach (string strID in strIDs.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (strID.Trim() != string.Empty && !listIDs.Contains(strID.Trim()))
                    listIDs.Add(strID.Trim());
            }
            return listIDs;
        }

        /// <summary>
        /// Shop categories per shop product group (ISHOPW2K: NUMMER, ISHOPNR, KATEGORIE).
        /// </summary>
        public static SortedList<string, List<string>> leseIShopWG2IShopKategorie(string strIShopNr)
        {
            SortedList<string, List<string>> slist = new SortedList<string, List<string>>();
            leseKategorieZuordnung("ISHOPW2K", strIShopNr, (strNr, strKategorie) =>
            {
                if (!slist.ContainsKey(strNr)) slist.Add(strNr, new List<string>());
                if (!slist[strNr].Contains(strKategorie)) slist[strNr].Add(strKategorie);
            });
            return slist;
        }

        /// <summary>
        /// Shop categories per supplier number (LIEF2KAT: NUMMER, ISHOPNR, KATEGORIE).
        /// </summary>
        public static SortedList<int, List<string>> leseLieferant2IShopKategorie(string strIShopNr)
        {
            SortedList<int, List<string>> slist = new SortedList<int, List<string>>();
            leseKategorieZuordnung("LIEF2KAT", strIShopNr, (strNr, strKategorie) =>
            {
                int iNr;
                if (!int.TryParse(strNr, out iNr)) return;
                if (!slist.ContainsKey(iNr)) slist.Add(iNr, new List<string>());
                if (!slist[iNr].Contains(strKategorie)) slist[iNr].Add(strKategorie);
            });
            return slist;
        }

        private static void leseKategorieZuordnung(string strDatei, string strIShopNr, Action<string, string> merke)
        {
            using (DBDatei db = new DBDatei(strDatei))
            {
                if (!db.isValid() || db.select(strDatei) != DBCode.__r4success)
                    return;
                for (db.HISTop(); !db.eof(); db.HISSkip())
                {
                    if (!db.deleted() && db.GetTrim("ISHOPNR") == strIShopNr.Trim() && db.GetTrim("KATEGORIE") != string.Empty)
                        merke(db.GetTrim("NUMMER"), db.GetTrim("KATEGORIE"));
                }
                db.close();
            }
        }

        /// <summary>
        /// Article kind of a product group (cached in slistWGArtikelart).
        /// </summary>
        public static uint getWarengruppeArtikelart(string strWarengruppe, ref SortedList<string, uint> slistWGArtikelart)
        {
            if (!slistWGArtikelart.ContainsKey(strWarengruppe))
            {
                uint uiArt = 0;
                using (AI_Warengruppe oWG = AI_Warengruppe.getObject(strWarengruppe))
                {
                    if (oWG != null && oWG.istGueltig())
                        uiArt = (uint)Math.Max(oWG.getArtiArt(), 0);
                }
                slistWGArtikelart.Add(strWarengruppe, uiArt);
            }
            return slistWGArtikelart[strWarengruppe];
        }

        /// <summary>
        /// The size runs an article kind may use, from [DORRATOR] DORRATOR_GROESSENGAENGE_ARTIKELART_&lt;kind&gt;
        /// of the import INI ("1,5,7"; none when missing), cached in slistEASgg.
        /// </summary>
        public static void getArtikelartGG(uint uiArtikelart, ref SortedList<uint, List<int>> slistEASgg, string strIniDatei)
        {
            if (slistEASgg.ContainsKey(uiArtikelart))
                return;
            List<int> listGG = new List<int>();
            string strGG = MiroRoNET.GetIni("DORRATOR", string.Format("DORRATOR_GROESSENGAENGE_ARTIKELART_{0}", uiArtikelart), "", getIniDatei_HisImport(strIniDatei, ""));
            foreach (string strNr in strGG.Split(new char[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int iNr;
                if (int.TryParse(strNr.Trim(), out iNr) && !listGG.Contains(iNr))
                    listGG.Add(iNr);
            }
            slistEASgg.Add(uiArtikelart, listGG);
        }

        #endregion

        #region Mapping der Feed-Stammdaten (OR_LIEF, OR_WGRP, OR_FARB, OR_SAIS, OR_MAT)

        /// <summary>
        /// HIS supplier of a feed supplier (number, else name) from OR_LIEF; its GLN goes to
        /// slistMappingGLN. A feed value seen the first time gets an OR_LIEF record to be mapped
        /// by hand. Returns the HIS number; without mapping "#" (bErgebnis false) or "".
        /// </summary>
        public static string getMappingLieferant(string strFirma, string strNr, string strName, ref DBDatei dbOR_LIEF,
            ref SortedList<string, string> slistMapping, ref SortedList<string, string> slistMappingGLN, ref List<string> listMappingFehler, bool bErgebnis)
        {
            if (slistMappingGLN == null) slistMappingGLN = new SortedList<string, string>();
            SortedList<string, string> slistGLN = slistMappingGLN;
            return getMapping(strFirma, strNr, strName, ref dbOR_LIEF, "LIEF", ref slistMapping, ref listMappingFehler, bErgebnis, (strKey, strHisNr) =>
            {
                string strGLN = "";
                if (strHisNr != string.Empty)
                {
                    using (AI_Lieferant oLief = AI_Lieferant.getObject(strHisNr))
                    {
                        if (oLief.istGueltig())
                        {
                            strHisNr = oLief.getNummer().Trim();
                            strGLN = oLief.getILN().Trim();
                        }
                        else
                        {
                            strHisNr = "";
                        }
                    }
                }
                slistGLN[strKey] = strGLN;
                return strHisNr;
            });
        }

        public static string getMappingWarengruppe(string strFirma, string strNr, string strName, ref DBDatei dbOR_WGRP,
            ref SortedList<string, string> slistMapping, ref List<string> listMappingFehler, bool bErgebnis)
        {
            return getMapping(strFirma, strNr, strName, ref dbOR_WGRP, "WGRP", ref slistMapping, ref listMappingFehler, bErgebnis, null);
        }

        public static string getMappingFarbe(string strFirma, string strNr, string strName, ref DBDatei dbOR_FARB,
            ref SortedList<string, string> slistMapping, ref List<string> listMappingFehler, bool bErgebnis)
        {
            return getMapping(strFirma, strNr, strName, ref dbOR_FARB, "FARB", ref slistMapping, ref listMappingFehler, bErgebnis, null);
        }

        public static string getMappingSaison(string strFirma, string strNr, string strName, ref DBDatei dbOR_SAIS,
            ref SortedList<string, string> slistMapping, ref List<string> listMappingFehler, bool bErgebnis)
        {
            return getMapping(strFirma, strNr, strName, ref dbOR_SAIS, "SAIS", ref slistMapping, ref listMappingFehler, bErgebnis, null);
        }

        public static string getMappingMaterial(string strFirma, string strNr, string strName, ref DBDatei dbOR_MAT,
            ref SortedList<string, string> slistMapping, ref List<string> listMappingFehler, bool bErgebnis)
        {
            return getMapping(strFirma, strNr, strName, ref dbOR_MAT, "MAT", ref slistMapping, ref listMappingFehler, bErgebnis, null);
        }

        /// <summary>
        /// One mapping table OR_&lt;kind&gt; (FIRMA, H_&lt;kind&gt;NR, H_&lt;kind&gt;NAME, &lt;kind&gt;NR, tag
        /// FIRMA+H_&lt;kind&gt;NR+H_&lt;kind&gt;NAME): the feed value is looked up by its number, or by its
        /// name where the feed has no number, and remembered in slistMapping ("" when unmapped).
        /// </summary>
        private static string getMapping(string strFirma, string strNr, string strName, ref DBDatei dbOR, string strArt,
            ref SortedList<string, string> slistMapping, ref List<string> listMappingFehler, bool bErgebnis, Func<string, string, string> pruefeHisNr)
        {
            strNr = (strNr ?? "").Trim();
            strName = (strName ?? "").Trim();
            if (slistMapping == null) slistMapping = new SortedList<string, string>();
            if (listMappingFehler == null) listMappingFehler = new List<string>();
            string strKey = strNr != string.Empty ? strNr : strName;

            if (!slistMapping.ContainsKey(strKey))
            {
                string strFeldNr = "H_" + strArt + "NR", strFeldName = "H_" + strArt + "NAME", strFeldHis = strArt + "NR";
                string strHisNr = "";
                bool bGefunden = false;
                int iLenNr = dbOR.GetFeldLen(strFeldNr);
                int iLenName = dbOR.GetFeldLen(strFeldName);
                string strSuche = strFirma + (strNr != string.Empty ? strNr.PadRight(iLenNr).Substring(0, iLenNr) : new string(' ', iLenNr) + strName.PadRight(iLenName).Substring(0, iLenName));
                if (dbOR.HISSeek(strSuche) == DBCode.__r4success)
                {
                    bGefunden = true;
                    strHisNr = dbOR.GetTrim(strFeldHis);
                    if (strNr != string.Empty && dbOR.GetTrim(strFeldName) == string.Empty && strName != string.Empty && dbOR.HISLock())
                    {
                        dbOR.Put(strFeldName, strName);
                        dbOR.unlock();
                    }
                }
                if (!bGefunden && dbOR.NeuAppend() == DBCode.__r4success && dbOR.HISLock())
                {
                    dbOR.Put("FIRMA", strFirma);
                    dbOR.Put(strFeldNr, strNr);
                    dbOR.Put(strFeldName, strName);
                    dbOR.unlock();
                }
                if (pruefeHisNr != null)
                    strHisNr = pruefeHisNr(strKey, strHisNr);
                slistMapping.Add(strKey, strHisNr);
            }

            if (slistMapping[strKey] == string.Empty)
            {
                if (!listMappingFehler.Contains(strKey))
                    listMappingFehler.Add(strKey);
                return bErgebnis ? string.Empty : "#";
            }
            return slistMapping[strKey];
        }

        #endregion

        #region Preisaktionen und Verkaufswerte

        /// <summary>
        /// Price actions (PREISAKT) as seen at dtStichtag: slistAktionStart gets each started
        /// action with its start date, slistAktionEnde each ended one with the day its old price
        /// came back (yyyyMMdd), listAktionAktiv the actions in force.
        /// </summary>
        public static void holePreisaktionInfos(DateTime dtStichtag, ref SortedList<string, string> slistAktionStart,
            ref SortedList<string, string> slistAktionEnde, ref List<string> listAktionAktiv)
        {
            if (slistAktionStart == null) slistAktionStart = new SortedList<string, string>();
            if (slistAktionEnde == null) slistAktionEnde = new SortedList<string, string>();
            if (listAktionAktiv == null) listAktionAktiv = new List<string>();
            DateTime dtTag = dtStichtag.Date;
            using (DBDatei dbPREISAKT = new DBDatei("PREISAKT"))
            {
                if (!dbPREISAKT.isValid())
                    return;
                for (dbPREISAKT.HISTop(); !dbPREISAKT.eof(); dbPREISAKT.HISSkip())
                {
                    string strAktion = dbPREISAKT.GetTrim("AKTION");
                    if (dbPREISAKT.deleted() || strAktion == string.Empty)
                        continue;
                    DateTime dtStart = dbPREISAKT.GetDatum("STARTDAT");
                    DateTime dtEnde = dbPREISAKT.GetTrim("ENDDAT") == string.Empty ? DateTime.MaxValue : dbPREISAKT.GetDatum("ENDDAT");
                    if (dtStart > dtTag)
                        continue;
                    slistAktionStart[strAktion] = dtStart.ToString("yyyyMMdd");
                    if (dtEnde < dtTag)
                        slistAktionEnde[strAktion] = dtEnde.AddDays(1).ToString("yyyyMMdd");
                    else if (!listAktionAktiv.Contains(strAktion))
                        listAktionAktiv.Add(strAktion);
                }
                dbPREISAKT.close();
            }
        }

        /// <summary>
        /// Sales (VERKAUF) and returns (RCKNAHME) of an article since dtAb, per branch and size
        /// (size 0: all sizes); each record is one piece at PREIS. iModusFilialen 0 counts the
        /// branches of listFilialen (all without a list), 1 those of listDispoFilialen.
        /// </summary>
        public static SortedList<string, SortedList<uint, VKWerte>> holeVKWerte(string strIArtNr, int iExportVerkauf, ref DBDatei dbVERKAUF, ref DBDatei dbRCKNAHME,
            DateTime dtAb, int iModusFilialen, List<string> listFilialen, List<string> listDispoFilialen)
        {
            SortedList<string, SortedList<uint, VKWerte>> slistVKWerte = new SortedList<string, SortedList<uint, VKWerte>>();
            List<string> listNurFilialen = iModusFilialen == 1 ? listDispoFilialen : listFilialen;
            foreach (bool bVerkauf in new bool[] { true, false })
            {
                DBDatei db = bVerkauf ? dbVERKAUF : dbRCKNAHME;
                if (db == null || !db.isValid())
                    continue;
                if (db.HISSeek(strIArtNr) != DBCode.__r4success)
                    continue;
                while (!db.eof() && db.GetStr("IARTNR") == strIArtNr)
                {
                    if (db.deleted())
                    {
                        db.HISSkip();
                        continue;
                    }
                    string strFiliale = db.GetTrim("FILIALE");
                    DateTime dtTag;
                    bool bDatum = DateTime.TryParseExact(db.GetStr("JAHR").Trim() + db.GetStr("MONAT").Trim().PadLeft(2, '0') + db.GetStr("TAG").Trim().PadLeft(2, '0'),
                        "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out dtTag);
                    if ((!bDatum || dtTag >= dtAb.Date) && (listNurFilialen == null || listNurFilialen.Count == 0 || listNurFilialen.Contains(strFiliale)))
                    {
                        if (!slistVKWerte.ContainsKey(strFiliale))
                            slistVKWerte.Add(strFiliale, new SortedList<uint, VKWerte>());
                        double dPreis = db.GetDouble("PREIS");
                        int iGroesse = db.GetInt("GROESSE");
                        foreach (uint uiGroesse in new uint[] { 0, (uint)Math.Max(iGroesse, 0) })
                        {
                            if (!slistVKWerte[strFiliale].ContainsKey(uiGroesse))
                                slistVKWerte[strFiliale].Add(uiGroesse, new VKWerte());
                            VKWerte vk = slistVKWerte[strFiliale][uiGroesse];
                            if (bVerkauf)
                            {
                                vk.m_iMengeGesamt_Verkauf++;
                                vk.m_dVKist_Verkauf += dPreis;
                                vk.m_iMengeGesamt++;
                                vk.m_dVKist += dPreis;
                            }
                            else
                            {
                                vk.m_iMengeGesamt_Ruecknahme++;
                                vk.m_dVKist_Ruecknahme += dPreis;
                                vk.m_iMengeGesamt--;
                                vk.m_dVKist -= dPreis;
                            }
                            if (iGroesse <= 0) break;
                        }
                    }
                    db.HISSkip();
                }
            }
            return slistVKWerte;
        }

        #endregion

        #region Änderungsprüfungen (seit dem Änderungsstempel uiAZ)

        /// <summary>
        /// Adds the article to the change list (and the sub-list, when wanted).
        /// </summary>
        private static bool merkeAenderung(string strIArtNr, ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Teil)
        {
            if (!listUpdateArtikel.Contains(strIArtNr)) listUpdateArtikel.Add(strIArtNr);
            if (bListe && listUpdateArtikel_Teil != null && !listUpdateArtikel_Teil.Contains(strIArtNr)) listUpdateArtikel_Teil.Add(strIArtNr);
            return true;
        }

        /// <summary>
        /// Whether a record of the article (positioned by strSuche on the selected tag, the
        /// article number first) not deleted and accepted by bSatz was changed after uiAZ.
        /// </summary>
        private static bool istGeaendert(DBDatei db, string strSuche, string strIArtNr, uint uiAZ, Func<DBDatei, bool> bSatz)
        {
            if (db == null || !db.isValid() || db.HISSeek(strSuche) != DBCode.__r4success)
                return false;
            while (!db.eof() && db.GetStr("IARTNR") == strIArtNr)
            {
                if (!db.deleted() && (bSatz == null || bSatz(db)) && db.GetAZ() > uiAZ)
                    return true;
                db.HISSkip();
            }
            return false;
        }

        private static bool pruefe(DBDatei db, string strSuche, string strIArtNr, uint uiAZ, bool bPruefen, Func<DBDatei, bool> bSatz,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Teil)
        {
            if (!bPruefen || !istGeaendert(db, strSuche, strIArtNr, uiAZ, bSatz))
                return false;
            return merkeAenderung(strIArtNr, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Teil);
        }

        private static Func<DBDatei, bool> inFilialen(List<string> listFilialen, params string[] vstrFelder)
        {
            return db =>
            {
                if (listFilialen == null) return false;
                foreach (string strFeld in vstrFelder)
                    if (listFilialen.Contains(db.GetTrim(strFeld))) return true;
                return false;
            };
        }

        /// <summary>Article master data (ARTIKEL, tag IARTNR).</summary>
        public static bool pruefeAufAenderung_ARTIKEL(ref DBDatei dbARTIKEL, string strIArtNr, uint uiAZ, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Stammdaten)
        {
            return pruefe(dbARTIKEL, strIArtNr, strIArtNr, uiAZ, bPruefen, null, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Stammdaten);
        }

        /// <summary>Article texts (ART_TXT2).</summary>
        public static bool pruefeAufAenderung_ART_TXT2(ref DBDatei dbART_TXT2, string strIArtNr, uint uiAZ, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Stammdaten)
        {
            return pruefe(dbART_TXT2, strIArtNr, strIArtNr, uiAZ, bPruefen, null, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Stammdaten);
        }

        /// <summary>Storage places (ART_LAGR), only for storage place mode 2.</summary>
        public static bool pruefeAufAenderung_ART_LAGR(ref DBDatei dbART_LAGR, string strIArtNr, uint uiAZ, int iExportLagerort, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Stammdaten)
        {
            return pruefe(dbART_LAGR, strIArtNr, strIArtNr, uiAZ, bPruefen && iExportLagerort == 2, null, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Stammdaten);
        }

        /// <summary>Shop texts of the article in this shop (ISHOPATX, IARTNR+ISHOPNR).</summary>
        public static bool pruefeAufAenderung_ISHOPATX(ref DBDatei dbISHOPATX, string strIShopNr, string strIArtNr, uint uiAZ, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Stammdaten)
        {
            return pruefe(dbISHOPATX, strIArtNr + strIShopNr, strIArtNr, uiAZ, bPruefen, db => db.GetTrim("ISHOPNR") == strIShopNr.Trim(),
                ref listUpdateArtikel, bListe, ref listUpdateArtikel_Stammdaten);
        }

        /// <summary>EAN codes of the article (EAN_CODE by IARTNR).</summary>
        public static bool pruefeAufAenderung_EAN_CODE(ref DBDatei dbEAN_CODE, string strIArtNr, uint uiAZ, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Stammdaten)
        {
            return pruefe(dbEAN_CODE, strIArtNr, strIArtNr, uiAZ, bPruefen, null, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Stammdaten);
        }

        /// <summary>
        /// Prices: branch prices (FIL_PREI) of the given branches, client prices (MANPRGR,
        /// MANDANT+IARTNR) of their clients and the price groups (PREISGRP) changed after uiAZ, or
        /// a price action of one of them that started or ended after the last export (yyyyMMdd;
        /// without one, the update time stamp's date) and by today.
        /// </summary>
        public static bool pruefeAufAenderung_FIL_PREI_MANPRGR_PREISGRP(ref DBDatei dbFIL_PREI, ref DBDatei dbMANPRGR, ref DBDatei dbPREISGRP,
            SortedList<string, string> slistFilialeMandant, string strIArtNr, uint uiAZ, string strLetzterExport_yyyyMMdd, string strUpdateTimeStamp_yyyyMMdd,
            SortedList<string, string> slistAktionStart, SortedList<string, string> slistAktionEnde, List<string> listAktionAktiv, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Preise)
        {
            if (!bPruefen)
                return false;
            string strSeit = (strLetzterExport_yyyyMMdd ?? "").Trim() != string.Empty ? strLetzterExport_yyyyMMdd.Trim() : (strUpdateTimeStamp_yyyyMMdd ?? "").Trim();
            string strHeute = DateTime.Now.ToString("yyyyMMdd");
            Func<DBDatei, bool> aktionGewechselt = db =>
            {
                string strAktion = db.GetTrim("PR_AKTIV");
                string strDatum;
                if (strAktion == string.Empty) return false;
                if (slistAktionStart != null && slistAktionStart.TryGetValue(strAktion, out strDatum) && string.CompareOrdinal(strDatum, strSeit) > 0 && string.CompareOrdinal(strDatum, strHeute) <= 0) return true;
                if (slistAktionEnde != null && slistAktionEnde.TryGetValue(strAktion, out strDatum) && string.CompareOrdinal(strDatum, strSeit) > 0 && string.CompareOrdinal(strDatum, strHeute) <= 0) return true;
                return false;
            };
            List<string> listFilialen = slistFilialeMandant == null ? new List<string>() : new List<string>(slistFilialeMandant.Keys);
            bool bGeaendert = istGeaendert(dbFIL_PREI, strIArtNr, strIArtNr, uiAZ, inFilialen(listFilialen, "FILIALE"))
                || istAktionGewechselt(dbFIL_PREI, strIArtNr, strIArtNr, db => listFilialen.Contains(db.GetTrim("FILIALE")) && aktionGewechselt(db));
            if (!bGeaendert && slistFilialeMandant != null)
            {
                List<string> listMandanten = new List<string>();
                foreach (string strMandant in slistFilialeMandant.Values)
                    if (!listMandanten.Contains(strMandant)) listMandanten.Add(strMandant);
                foreach (string strMandant in listMandanten)
                {
                    if (istGeaendert(dbMANPRGR, strMandant + strIArtNr, strIArtNr, uiAZ, db => db.GetStr("MANDANT") == strMandant)
                        || istAktionGewechselt(dbMANPRGR, strMandant + strIArtNr, strIArtNr, db => db.GetStr("MANDANT") == strMandant && aktionGewechselt(db)))
                    {
                        bGeaendert = true;
                        break;
                    }
                }
            }
            if (!bGeaendert)
                bGeaendert = istGeaendert(dbPREISGRP, strIArtNr, strIArtNr, uiAZ, null) || istAktionGewechselt(dbPREISGRP, strIArtNr, strIArtNr, aktionGewechselt);
            return bGeaendert && merkeAenderung(strIArtNr, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Preise);
        }

        private static bool istAktionGewechselt(DBDatei db, string strSuche, string strIArtNr, Func<DBDatei, bool> bSatz)
        {
            if (db == null || !db.isValid() || db.HISSeek(strSuche) != DBCode.__r4success)
                return false;
            while (!db.eof() && db.GetStr("IARTNR") == strIArtNr)
            {
                if (!db.deleted() && bSatz(db))
                    return true;
                db.HISSkip();
            }
            return false;
        }

        /// <summary>Stock (ARTDAT) in the stock branches.</summary>
        public static bool pruefeAufAenderung_ARTDAT(ref DBDatei dbARTDAT, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbARTDAT, strIArtNr, strIArtNr, uiAZ, bPruefen, inFilialen(listBestandsFilialen, "FILIALE"), ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        /// <summary>Online sales not yet booked (VERKTEMP) in the stock branches.</summary>
        public static bool pruefeAufAenderung_VERKTEMP(ref DBDatei dbVERKTEMP, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bVirtuell, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbVERKTEMP, strIArtNr, strIArtNr, uiAZ, bVirtuell && bPruefen, inFilialen(listBestandsFilialen, "FILIALE"), ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        /// <summary>Requests and shipping requests (WV_POS), any branch.</summary>
        public static bool pruefeAufAenderung_WV_POS(ref DBDatei dbWV_POS, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bVersandAnforderung, bool bAnforderungen, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbWV_POS, strIArtNr, strIArtNr, uiAZ, (bVersandAnforderung || bAnforderungen) && bPruefen, null, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        /// <summary>Shipped orders (VSP_BEST), any branch.</summary>
        public static bool pruefeAufAenderung_VSP_BEST(ref DBDatei dbVSP_BEST, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bVirtuell, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbVSP_BEST, strIArtNr, strIArtNr, uiAZ, bVirtuell && bPruefen, null, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        /// <summary>Online transfers (WV_TEMP) from or to a stock branch.</summary>
        public static bool pruefeAufAenderung_WV_TEMP(ref DBDatei dbWV_TEMP, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bVirtuell, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbWV_TEMP, strIArtNr, strIArtNr, uiAZ, bVirtuell && bPruefen, inFilialen(listBestandsFilialen, "VONFIL", "ANFIL"), ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        /// <summary>Online receipts (WE_TEMP) in the stock branches.</summary>
        public static bool pruefeAufAenderung_WE_TEMP(ref DBDatei dbWE_TEMP, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bVirtuell, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbWE_TEMP, strIArtNr, strIArtNr, uiAZ, bVirtuell && bPruefen, inFilialen(listBestandsFilialen, "FILIALE"), ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        /// <summary>Customer selections (LAUFDET) in the stock branches.</summary>
        public static bool pruefeAufAenderung_LAUFDET(ref DBDatei dbLAUFDET, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bVirtuell, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbLAUFDET, strIArtNr, strIArtNr, uiAZ, bVirtuell && bPruefen, inFilialen(listBestandsFilialen, "FILIALE"), ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        /// <summary>Manual stock blocks (BLOCKBST), any branch.</summary>
        public static bool pruefeAufAenderung_BLOCKBST(ref DBDatei dbBLOCKBST, List<string> listBestandsFilialen, string strIArtNr, uint uiAZ, bool bVirtuell, bool bPruefen,
            ref List<string> listUpdateArtikel, bool bListe, ref List<string> listUpdateArtikel_Bestand)
        {
            return pruefe(dbBLOCKBST, strIArtNr, strIArtNr, uiAZ, bVirtuell && bPruefen, null, ref listUpdateArtikel, bListe, ref listUpdateArtikel_Bestand);
        }

        #endregion
    }
}
