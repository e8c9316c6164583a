/*
 * Handles two maintenance jobs on TaldeVik.DBDatei tables. For order-number correction,
 * korrigiereDispoWEAufNrInt_leseDatei scans a table and groups record numbers by AUF_NRINT and
 * IARTNR, optionally collecting EK_PREIS and RED_SKONTO values. getListeRecNoLoeschen turns that
 * grouping into record numbers to delete, and korrigiereDispoWEAufNrInt_korrDatei deletes those
 * and rewrites AUF_NRINT from a mapping, logging every change to the protocol file. For closing
 * data, the public loescheAbschlussdaten lets the user pick a year and month-or-season entry from
 * MONABSCH through AuswahlAbschluss and asks for confirmation. It then deletes matching rows in
 * five tables, packs and reindexes the tables where it found matches, and reports the counts.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace HISMaintenance {
    public static partial class Sonderprogramme {
        /// <summary>
        /// Returns AUF_NRINT -&gt; IARTNR -&gt; record numbers in scan order, so index 0 of each
        /// list is the first record met for that pair. The four ref dictionaries may be null, and
        /// only the non-null ones are filled.
        /// </summary>
        private static SortedList<string, SortedList<string, List<int>>> korrigiereDispoWEAufNrInt_leseDatei(ref TaldeVik.DBDatei DATEI, string strDatei, List<string> listAufNrInt, ref SortedList<string, SortedList<string, double>> slistDispoEKB, ref SortedList<string, SortedList<string, double>> slistDispoEKN, ref SortedList<string, List<double>> slistIArtNrEKB, ref SortedList<string, List<double>> slistIArtNrEKN) {
            SortedList<string, SortedList<string, List<int>>> slistErgebnis = new SortedList<string, SortedList<string, List<int>>>();
            string strAufNrInt, strIArtNr;
            string strLetzteAufNrInt = "";
            DATEI.HISTop();
            while (!DATEI.eof()) {
                strAufNrInt = DATEI.GetStr("AUF_NRINT");
                // Skips blank order numbers, those whose first two characters compare below "23"
                // (e.g. "22..." is skipped, "23..." is kept), and those not in listAufNrInt when a
                // list is given. For ARTBESTP it also skips rows whose ART is not "10".
                if (strAufNrInt.Trim() == string.Empty || string.Compare(strAufNrInt.Substring(0, 2), "23") < 0 || (listAufNrInt != null && !listAufNrInt.Contains(strAufNrInt) || strDatei == "ARTBESTP" && DATEI.GetStr("ART") != "10")) {
                    DATEI.HISSkip();
                    continue;
                }
                // For ARTBESTP, an order is dropped from the result when it has only one distinct
                // IARTNR. The check runs whenever consecutive kept records change AUF_NRINT, so it
                // sees the group built up to that break.
                if (strDatei == "ARTBESTP" && strAufNrInt != strLetzteAufNrInt) {
                    if (slistErgebnis.ContainsKey(strLetzteAufNrInt) && slistErgebnis[strLetzteAufNrInt].Count == 1) {
                        slistErgebnis.Remove(strLetzteAufNrInt);
                    }
                    strLetzteAufNrInt = strAufNrInt;
                }
                if (!slistErgebnis.ContainsKey(strAufNrInt)) {
                    slistErgebnis.Add(strAufNrInt, new SortedList<string, List<int>>());
                }
                strIArtNr = DATEI.GetStr("IARTNR");
                if (!slistErgebnis[strAufNrInt].ContainsKey(strIArtNr)) {
                    slistErgebnis[strAufNrInt].Add(strIArtNr, new List<int>());
                }
                // getListeRecNoLoeschen relies on this order: for ARTBEST and ARTBESTP, every
                // entry after index 0 is treated as a duplicate.
                slistErgebnis[strAufNrInt][strIArtNr].Add(DATEI.recNo());
                // Prices are only collected for GRUPPE "01" or a trimmed "1". In the per-order
                // dictionaries the last record seen for an order/article pair overwrites earlier
                // values.
                if (slistDispoEKB != null) {
                    if (DATEI.GetStr("GRUPPE") == "01" || DATEI.GetTrim("GRUPPE") == "1") {
                        if (!slistDispoEKB.ContainsKey(strAufNrInt)) {
                            slistDispoEKB.Add(strAufNrInt, new SortedList<string, double>());
                        }
                        if (!slistDispoEKB[strAufNrInt].ContainsKey(strIArtNr)) {
                            slistDispoEKB[strAufNrInt].Add(strIArtNr, 0d);
                        }
                        slistDispoEKB[strAufNrInt][strIArtNr] = DATEI.GetDouble("EK_PREIS");
                    }
                }
                if (slistDispoEKN != null) {
                    if (DATEI.GetStr("GRUPPE") == "01" || DATEI.GetTrim("GRUPPE") == "1") {
                        if (!slistDispoEKN.ContainsKey(strAufNrInt)) {
                            slistDispoEKN.Add(strAufNrInt, new SortedList<string, double>());
                        }
                        if (!slistDispoEKN[strAufNrInt].ContainsKey(strIArtNr)) {
                            slistDispoEKN[strAufNrInt].Add(strIArtNr, 0d);
                        }
                        slistDispoEKN[strAufNrInt][strIArtNr] = DATEI.GetDouble("RED_SKONTO");
                    }
                }
                // Per article across all orders, each distinct EK_PREIS is kept once. Contains
                // compares doubles exactly, so values differing in the last digit both stay.
                if (slistIArtNrEKB != null) {
                    if (DATEI.GetStr("GRUPPE") == "01" || DATEI.GetTrim("GRUPPE") == "1") {
                        if (!slistIArtNrEKB.ContainsKey(strIArtNr)) {
                            slistIArtNrEKB.Add(strIArtNr, new List<double>());
                        }
                        if (!slistIArtNrEKB[strIArtNr].Contains(DATEI.GetDouble("EK_PREIS"))) {
                            slistIArtNrEKB[strIArtNr].Add(DATEI.GetDouble("EK_PREIS"));
                        }
                    }
                }
                if (slistIArtNrEKN != null) {
                    if (DATEI.GetStr("GRUPPE") == "01" || DATEI.GetTrim("GRUPPE") == "1") {
                        if (!slistIArtNrEKN.ContainsKey(strIArtNr)) {
                            slistIArtNrEKN.Add(strIArtNr, new List<double>());
                        }
                        if (!slistIArtNrEKN[strIArtNr].Contains(DATEI.GetDouble("RED_SKONTO"))) {
                            slistIArtNrEKN[strIArtNr].Add(DATEI.GetDouble("RED_SKONTO"));
                        }
                    }
                }
                DATEI.HISSkip();
            }
            // The last group has no following change of AUF_NRINT, so its single-article check is
            // repeated here after the loop.
            if (strDatei == "ARTBESTP" && slistErgebnis.ContainsKey(strLetzteAufNrInt) && slistErgebnis[strLetzteAufNrInt].Count == 1) {
                slistErgebnis.Remove(strLetzteAufNrInt);
            }
            return slistErgebnis;
        }

        /// <summary>
        /// For FIL_VORM every collected record number is returned. For ARTBEST and ARTBESTP all but
        /// the first per order/article are returned, e.g. [12, 40, 41] gives 40, 41 there and 12,
        /// 40, 41 for FIL_VORM. Other table names give null, which
        /// korrigiereDispoWEAufNrInt_korrDatei treats as nothing to delete.
        /// </summary>
        private static List<int> getListeRecNoLoeschen(string strDatei, SortedList<string, SortedList<string, List<int>>> slistAufNrIntIArtNrRecNo) {
            List<int> listRecNo = null;
            if (strDatei == "FIL_VORM" || strDatei == "ARTBEST" || strDatei == "ARTBESTP") {
                listRecNo = new List<int>();
                foreach (KeyValuePair<string, SortedList<string, List<int>>> kvpAufNrInt in slistAufNrIntIArtNrRecNo) {
                    foreach (KeyValuePair<string, List<int>> kvpIArtNr in kvpAufNrInt.Value) {
                        for (int iIndex = 0; iIndex < kvpIArtNr.Value.Count; iIndex++) {
                            if (strDatei == "FIL_VORM" || iIndex >= 1) {
                                listRecNo.Add(kvpIArtNr.Value[iIndex]);
                            }
                        }
                    }
                }
            }
            return listRecNo;
        }

        /// <summary>
        /// Walks the whole table once, deleting listed records and rewriting AUF_NRINT where
        /// slistAufNrIntIArtNrNEU maps the order/article pair to a different number. Returns the
        /// rewrite count, with deletions reported through iAnzahlGeloescht. Records whose lock
        /// fails are left unchanged and are not counted.
        /// </summary>
        private static int korrigiereDispoWEAufNrInt_korrDatei(ref TaldeVik.DBDatei DATEI, string strDatei, List<int> listRecNoLoeschen, ref int iAnzahlGeloescht, SortedList<string, SortedList<string, string>> slistAufNrIntIArtNrNEU, SortedList<string, SortedList<string, List<int>>> slistFIL_VORM, string strProtokollDatei) {
            int iAnzahlKorrigiert = 0;
            iAnzahlGeloescht = 0;
            DATEI.select();
            DATEI.HISTop();
            DATEI.HISTop();
            while (!DATEI.eof()) {
                // List.Contains is a linear search, run once for every record.
                if (listRecNoLoeschen != null && listRecNoLoeschen.Contains(DATEI.recNo())) {
                    if (DATEI.HISLock()) {
                        iAnzahlGeloescht = iAnzahlGeloescht + 1;
                        TaldeVik.DBCode.Write_Prot(string.Format("  RecNo {0} / AufNrInt {1} / IArtNr {2}: DS wird geloescht", DATEI.recNo(), DATEI.GetStr("AUF_NRINT"), DATEI.GetStr("IARTNR")), strProtokollDatei, true);
                        DATEI.LoeschSatz();
                        DATEI.unlock();
                    }
                    // A record picked for deletion is never also rewritten, even if the mapping
                    // contains its pair.
                    DATEI.HISSkip();
                    continue;
                }
                string strAufNrInt = DATEI.GetStr("AUF_NRINT");
                if (strAufNrInt.Trim() == string.Empty || !slistAufNrIntIArtNrNEU.ContainsKey(strAufNrInt)) {
                    DATEI.HISSkip();
                    continue;
                }
                string strIArtNr = DATEI.GetStr("IARTNR");
                if (!slistAufNrIntIArtNrNEU[strAufNrInt].ContainsKey(strIArtNr)) {
                    DATEI.HISSkip();
                    continue;
                }
                string strAufNrIntNeu = slistAufNrIntIArtNrNEU[strAufNrInt][strIArtNr];
                // When the mapped number equals the current one, the record is only logged as OK.
                if (strAufNrInt == strAufNrIntNeu) {
                    TaldeVik.DBCode.Write_Prot(string.Format("  RecNo {0} / AufNrInt {1} / IArtNr {2}: AufNrInt OK", DATEI.recNo(), DATEI.GetStr("AUF_NRINT"), DATEI.GetStr("IARTNR")), strProtokollDatei, true);
                    DATEI.HISSkip();
                    continue;
                }
                // If the old pair was collected from FIL_VORM, ARTBEST and ARTBESTP rows get
                // VORMERK cleared under their own lock before AUF_NRINT is rewritten under a
                // second lock.
                if (slistFIL_VORM.ContainsKey(strAufNrInt) && slistFIL_VORM[strAufNrInt].ContainsKey(strIArtNr)) {
                    if (strDatei == "ARTBEST" || strDatei == "ARTBESTP") {
                        if (DATEI.GetTrim("VORMERK") != string.Empty && DATEI.HISLock()) {
                            TaldeVik.DBCode.Write_Prot(string.Format("  RecNo {0} / AufNrInt {1} / IArtNr {2}: Feld VORMERK wird geleert", DATEI.recNo(), DATEI.GetStr("AUF_NRINT"), DATEI.GetStr("IARTNR")), strProtokollDatei, true);
                            DATEI.Put("VORMERK", "");
                            DATEI.unlock();
                        }
                    }
                }
                // The rewrite counts only when the lock succeeds.
                if (DATEI.HISLock()) {
                    iAnzahlKorrigiert++;
                    TaldeVik.DBCode.Write_Prot(string.Format("  RecNo {0} / AufNrInt {1} / IArtNr {2}: DS wird korrigiert -> AufNrInt NEU {3}", DATEI.recNo(), DATEI.GetStr("AUF_NRINT"), DATEI.GetStr("IARTNR"), strAufNrIntNeu), strProtokollDatei, true);
                    DATEI.Put("AUF_NRINT", strAufNrIntNeu);
                    DATEI.unlock();
                }
                DATEI.HISSkip();
            }
            return iAnzahlKorrigiert;
        }

        /// <summary>
        /// Returns false without deleting if the selection is cancelled, the year or month comes
        /// back blank, or the user answers No. The start is logged only if the protocol file's
        /// directory exists.
        /// </summary>
        public static bool loescheAbschlussdaten(string strProtokollDatei) {
            string strJahr = "";
            string strMonatSaison = "";
            string strInfo = "";
            if (AuswahlAbschluss(ref strJahr, ref strMonatSaison, ref strInfo) && strJahr.Trim() != string.Empty && strMonatSaison.Trim() != string.Empty && MessageBox.Show("Sollen die Daten zu  folgendem Abschluss gelöscht werden?\r\n\r\n" + strInfo + "\r\n\r\n", "", MessageBoxButtons.YesNo) == DialogResult.Yes) {
                if (strProtokollDatei != null && strProtokollDatei != string.Empty && Directory.Exists(Path.GetDirectoryName(strProtokollDatei))) {
                    TaldeVik.DBCode.Write_Prot("Start Abschluss löschen für " + strInfo, strProtokollDatei, true);
                }
                return loescheAbschlussdaten(strJahr, strMonatSaison, strProtokollDatei);
            }
            return false;
        }

        private static bool loescheAbschlussdaten(string strJahr, string strMonatSaison, string strProtokollDatei) {
            // Both flags are fixed to true, so tables are opened exclusively, the select call is
            // skipped, and tables with matches are always packed.
            bool bExklusiv = true;
            bool bPack = true;
            bool bGefunden;
            int iAnzahlDS, iZaehler, iSchritt;
            string strFeldMonat;
            List<string> listDateien = new List<string>();
            // MONABSCH is also the source of the entries AuswahlAbschluss offers. Its own matching
            // rows are deleted here, so a deleted and packed entry no longer appears in the
            // selection.
            listDateien.Add("ARTMBEST");
            listDateien.Add("ARTMBESM");
            listDateien.Add("ARTMDISP");
            listDateien.Add("ARTMDISM");
            listDateien.Add("MONABSCH");
            int iAnzahlGesamt = 0;
            SortedList<string, int> slistAnzahlGeloescht = new SortedList<string, int>();
            int iAnzahlDateien;
            HISForm.Tools.AI_WaitForm wait;
            TaldeVik.DBDatei datei;
            string strMeldung;
            foreach (string strName in listDateien) {
                slistAnzahlGeloescht.Add(strName, 0);
            }
            iAnzahlDateien = listDateien.Count;
            wait = null;
            datei = null;
            try {
                wait = new HISForm.Tools.AI_WaitForm();
                wait.NoEscape = true;
                ((Control)wait).Text = "Abschlussdaten löschen";
                wait.m_ProgressBar.Style = ProgressBarStyle.Continuous;
                wait.m_LbText.Text = "";
                wait.Show();
                datei = new TaldeVik.DBDatei();
                for (int iDatei = 0; iDatei < iAnzahlDateien; iDatei++) {
                    string strDatei = listDateien[iDatei].ToUpper();
                    // MONABSCH stores the month or season in MONAT_SAIS, while the other tables
                    // use MONAT.
                    strFeldMonat = strDatei == "MONABSCH" ? "MONAT_SAIS" : "MONAT";
                    wait.m_LbText.Text = string.Format("Datei {0}/{1}: {2}", iDatei + 1, iAnzahlDateien, strDatei);
                    wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                    ((Control)wait).Refresh();
                    bGefunden = false;
                    datei = new TaldeVik.DBDatei();
                    // A table that fails to open is skipped silently, and its count stays 0.
                    if (datei.OpenDatei(strDatei, bExklusiv ? TaldeVik.DBDatei.EXCLUSIVE : TaldeVik.DBDatei.SHARED, !bExklusiv) == TaldeVik.DBCode.__r4success) {
                        if (bExklusiv || datei.select() == TaldeVik.DBCode.__r4success) {
                            iAnzahlDS = datei.recCount();
                            // The division is integer, so 12000 records gives 12000 / 5000 * 10 =
                            // 20, and the bar moves on every 20th record. Below 5000 records the
                            // product is 0, and Math.Max makes it 1.
                            iSchritt = Math.Max(1, iAnzahlDS / 5000 * 10);
                            iZaehler = 0;
                            wait.setRange(iZaehler, iAnzahlDS, 1);
                            wait.m_ProgressBar.Value = wait.m_ProgressBar.Minimum;
                            datei.HISTop();
                            while (!datei.eof()) {
                                iZaehler++;
                                // Tables under 1000 records update the bar on every record,
                                // regardless of iSchritt.
                                if (iZaehler == 1 || iAnzahlDS < 1000 || iZaehler % iSchritt == 0) {
                                    wait.m_ProgressBar.Value = iZaehler;
                                    wait.m_ProgressBar.Refresh();
                                }
                                // The values come unchanged from MONABSCH's GetStr, so this
                                // compares the raw field strings exactly, without trimming.
                                if (datei.GetStr("JAHR") == strJahr && datei.GetStr(strFeldMonat) == strMonatSaison) {
                                    bGefunden = true;
                                    // If the lock fails the row stays and is not counted, but
                                    // bGefunden is already set, so pack and reindex still run.
                                    if (datei.HISLock()) {
                                        iAnzahlGesamt++;
                                        slistAnzahlGeloescht[strDatei] += 1;
                                        datei.LoeschSatz();
                                        datei.unlock();
                                    }
                                }
                                datei.HISSkip();
                            }
                            // Packing physically removes the rows that LoeschSatz marked as
                            // deleted.
                            if (bGefunden && bPack) {
                                wait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (PACK)", iDatei + 1, iAnzahlDateien, strDatei);
                                ((Control)wait).Refresh();
                                datei.pack();
                            }
                            datei.close();
                            // The table is reopened exclusively to rebuild its indexes after the
                            // pack. If this open fails, the reindex is skipped without notice.
                            if (bGefunden && bExklusiv && datei.OpenDatei(strDatei, TaldeVik.DBDatei.EXCLUSIVE) == TaldeVik.DBCode.__r4success) {
                                wait.m_LbText.Text = string.Format("Datei {0}/{1}: {2} (REINDEX)", iDatei + 1, iAnzahlDateien, strDatei);
                                ((Control)wait).Refresh();
                                datei.Reindex();
                                datei.close();
                            }
                        }
                    }
                    // Disposing and nulling here keeps the finally block from handling the same
                    // object again.
                    if (datei != null) {
                        datei.Dispose();
                        datei = null;
                    }
                }
            } catch (Exception ex) {
                MessageBox.Show(string.Format("Fehler: {0}\r\n", ex.ToString()), "FEHLER");
                return false;
            } finally {
                if (datei != null) {
                    if (datei.isValid()) {
                        datei.close();
                    }
                    datei.Dispose();
                }
                if (wait != null) {
                    wait.Close();
                    ((System.ComponentModel.Component)wait).Dispose();
                }
            }
            // The summary is built from slistAnzahlGeloescht. It is written to the protocol only
            // when its directory exists, but it is always shown.
            strMeldung = "Funktion \"Abschlussdaten löschen\" beendet!\r\n\r\n";
            strMeldung += "Datensätze gelöscht:\r\n";
            foreach (string strName in listDateien) {
                strMeldung += string.Format("{0}: {1}\r\n", strName, slistAnzahlGeloescht[strName]);
            }
            strMeldung += string.Format("{0}: {1}\r\n", "MONABSCH", slistAnzahlGeloescht["MONABSCH"]);
            strMeldung += "\r\n";
            if (strProtokollDatei != null && strProtokollDatei != string.Empty && Directory.Exists(Path.GetDirectoryName(strProtokollDatei))) {
                TaldeVik.DBCode.Write_Prot(strMeldung, strProtokollDatei, true);
            }
            MessageBox.Show(strMeldung);
            return true;
        }

        /// <summary>
        /// Builds the selection list from non-deleted MONABSCH rows of TYP "M" or "S", keyed as
        /// "JAHR|MONAT_SAIS". Returns the chosen key split back into year and month or season, plus
        /// the display text.
        /// </summary>
        private static bool AuswahlAbschluss(ref string strJahr, ref string strMonatSaison, ref string strInfo) {
            strJahr = "";
            strMonatSaison = "";
            strInfo = "";
            int iRecNo;
            string strKey;
            SortedList<string, int> slistKeyRecNo = new SortedList<string, int>();
            SortedList<string, string> slistKeyText = new SortedList<string, string>();
            string strAuswahl;
            SortedList<int, string> slistRecNoKey;
            int iAnzahl;
            string[,] arrDaten;
            string[] arrSpalten;
            int iIndex;
            // On false, strJahr and strMonatSaison still hold the last row read here, so callers
            // must test the result before using them.
            using (TaldeVik.DBDatei datei = new TaldeVik.DBDatei("MONABSCH")) {
                if (datei.isValid()) {
                    datei.top();
                    while (!datei.eof()) {
                        if (!datei.deleted()) {
                            iRecNo = datei.recNo();
                            string strTyp = datei.GetStr("TYP");
                            strJahr = datei.GetStr("JAHR");
                            strMonatSaison = datei.GetStr("MONAT_SAIS");
                            string strDatum = datei.GetDatum("START_DAT").ToString("dd.MM.yyyy");
                            string strZeit = datei.GetStr("START_ZEIT").Trim();
                            // A six-character time such as "143005" becomes "14:30:05". Other
                            // lengths stay as trimmed.
                            if (strZeit.Length == 6) {
                                strZeit = string.Format("{0}:{1}:{2}", strZeit.Substring(0, 2), strZeit.Substring(2, 2), strZeit.Substring(4, 2));
                            }
                            if (strTyp == "M" || strTyp == "S") {
                                strKey = string.Format("{0}|{1}", strJahr, strMonatSaison);
                                if (!slistKeyRecNo.ContainsKey(strKey)) {
                                    slistKeyRecNo.Add(strKey, 0);
                                }
                                // Each key keeps the highest record number among its rows, which
                                // sets its place in the list and its "Nr" column.
                                if (iRecNo > slistKeyRecNo[strKey]) {
                                    slistKeyRecNo[strKey] = iRecNo;
                                }
                                if (!slistKeyText.ContainsKey(strKey)) {
                                    slistKeyText.Add(strKey, "");
                                }
                                // The text of the last matching row read wins. The "|" splits it
                                // into the label and the date-time columns at the fill step below.
                                if (strTyp == "M") {
                                    slistKeyText[strKey] = string.Format("Monat {0}/{1}|{2} um {3} Uhr", strMonatSaison, strJahr, strDatum, strZeit);
                                } else {
                                    slistKeyText[strKey] = string.Format("Saison {0}|{1} um {2} Uhr", strMonatSaison, strDatum, strZeit);
                                }
                            }
                        }
                        datei.skip();
                    }
                }
            }
            strAuswahl = null;
            slistRecNoKey = new SortedList<int, string>();
            foreach (KeyValuePair<string, int> kvp in slistKeyRecNo) {
                // Record numbers cannot collide here, because each row belongs to exactly one key.
                slistRecNoKey.Add(kvp.Value, kvp.Key);
            }
            iAnzahl = slistRecNoKey.Count;
            // The grid has four data columns but three headings. Column 0 holds the key, and the
            // returned strAuswahl is parsed as that key.
            arrDaten = new string[iAnzahl, 4];
            arrSpalten = new string[] { "Nr", "Abschluss", "Datum Zeit" };
            iIndex = -1;
            foreach (KeyValuePair<int, string> kvp in slistRecNoKey) {
                iIndex++;
                string strText = slistKeyText[kvp.Value];
                // Rows are filled from the end, so ascending record numbers become descending.
                // With keys at record 5 and 9, the one at 9 is shown first.
                arrDaten[iAnzahl - iIndex - 1, 0] = kvp.Value;
                arrDaten[iAnzahl - iIndex - 1, 1] = kvp.Key.ToString();
                arrDaten[iAnzahl - iIndex - 1, 2] = strText.Substring(0, strText.IndexOf("|"));
                arrDaten[iAnzahl - iIndex - 1, 3] = strText.Substring(strText.IndexOf("|") + 1);
            }
            // A cancelled selection or a blank result returns false.
            if (HisGui.AI_Selektiere.SelektiereObj(out strAuswahl, arrDaten, "Auswahl Abschluß löschen", arrSpalten, false, 0, 1, null) && strAuswahl != null && strAuswahl.Trim() != string.Empty) {
                strJahr = strAuswahl.Substring(0, strAuswahl.IndexOf("|"));
                strMonatSaison = strAuswahl.Substring(strAuswahl.IndexOf("|") + 1);
                strInfo = slistKeyText[strAuswahl];
                return true;
            }
            return false;
        }

        /// <summary>
        /// Holds an ID, a name, a list value, and lists of Warengruppen and Werte. The constructor
        /// and setters store the given list references as they are.
        /// </summary>
        private class Cyvimex_CustProp {
            private int m_iID;
            private string m_strName;
            private string m_strListe;
            private List<string> m_listWarengruppen;
            private List<string> m_listWerte;

            public Cyvimex_CustProp(int iID, string strName, string strListe, List<string> listWarengruppen, List<string> listWerte) {
                m_iID = iID;
                m_strName = strName;
                m_strListe = strListe;
                m_listWarengruppen = listWarengruppen;
                m_listWerte = listWerte;
            }

            public int ID {
                get { return m_iID; }
                set { m_iID = value; }
            }

            public string Name {
                get { return m_strName; }
                set { m_strName = value; }
            }

            public string Liste {
                get { return m_strListe; }
                set { m_strListe = value; }
            }

            public List<string> Warengruppen {
                get { return m_listWarengruppen; }
                set { m_listWarengruppen = value; }
            }

            public List<string> Werte {
                get { return m_listWerte; }
                set { m_listWerte = value; }
            }
        }
    }
}
