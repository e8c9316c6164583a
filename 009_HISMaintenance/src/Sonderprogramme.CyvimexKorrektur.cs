/*
 * Three maintenance routines over DBF tables: one copies category names from an Excel sheet into
 * ISHOPKAT, one removes ARTCUSTC records whose ID belongs to a firm that does not carry the
 * article, and one checks each article's EAN codes and writes CSV logs before handing the results
 * to a cleanup step. Each routine copies the tables it touches into an ALT subfolder of a
 * timestamped folder under BACKUP before working, and into a NEU subfolder afterwards. The EAN
 * check walks EAN_CODE grouped by article and passes each group to
 * cyvimex_Korrektur_EAN12_Pruefung. That method then calls cyvimex_Korrektur_EAN12_Bereinigung,
 * and all three share open table handles and log writers passed by ref.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.Misc;
using System.IO;

namespace HISMaintenance
{
    public static partial class Sonderprogramme
    {
        #region " cyvimex: Update IShop Kategorien"

        /// <summary>
        /// Reads ID/name pairs from sheet "Tabelle1" of a user-chosen Excel file and writes each
        /// name into the TEXT field of the matching ISHOPKAT record. A single duplicate ID in the
        /// sheet cancels the whole update and lists the duplicates instead.
        /// </summary>
        public static void cyvimex_UpdateIShopKategorien()
        {
            string strTab = "Tabelle1";
            int iSpalte_ID = 1;
            int iSpalte_Name = 2;
            // Rows 1 to 5499 are read; any data below row 5499 is ignored.
            int iMaxZeilen = 5500;

            // Collects "ID name" lines for IDs seen more than once; if non-empty at the end,
            // nothing is written to the database.
            string strFehl = "";
            // Keyed by ID, so the later database pass visits the categories in ascending string
            // order of ID.
            SortedList<string, string> slKatName = new SortedList<string, string>();

            AI_ExcelSSG objExcel = null;
            if (objExcel == null) { objExcel = new AI_ExcelSSG(false); } else { objExcel.reset(); }

            // The file dialog can change the process working directory, so it is saved here and
            // restored after the dialog closes.
            string strCurDir = Environment.CurrentDirectory;

            string strID, strName;
            string strNewExcelFile = "";
            OpenFileDialog ofdMy = new OpenFileDialog();
            ofdMy.Filter = "xlsx-Datei (*.xls)|*.xls";
            if (ofdMy.ShowDialog() == DialogResult.OK)
            {
                strNewExcelFile = ofdMy.FileName;
            }

            //In Pfadeinstellung zurückkehren
            Environment.CurrentDirectory = strCurDir;

            // A cancelled dialog leaves the file name empty and ends the routine before any backup
            // or change.
            if (strNewExcelFile == string.Empty) { return; }

            // The worksheets must be loaded before findWorksheetByName can locate the tab by name.
            objExcel.openFile(strNewExcelFile, "", false);
            objExcel.getWorksheets();

            if (objExcel.findWorksheetByName(strTab))
            {
                for (int iZeile = 1; iZeile < iMaxZeilen; iZeile++)
                {
                    // Both values are cleared before each read, so the check below judges only the
                    // current row.
                    strID = "";
                    strName = "";
                    objExcel.getCellValue(iZeile, iSpalte_ID, ref strID);
                    objExcel.getCellValue(iZeile, iSpalte_Name, ref strName);
                    // Only rows with a four-digit ID and a non-empty name count; header rows,
                    // blank rows and other IDs are silently skipped.
                    if (strID != string.Empty && cyvimex_ImportWG_IstWGNummer(strID) && strName != string.Empty)
                    {
                        // The first occurrence of an ID is kept; every later row with the same ID
                        // is added to the error text and blocks the update.
                        if (!slKatName.ContainsKey(strID)) { slKatName.Add(strID, strName); }
                        else { strFehl += strID + " " + strName + "\r\n"; }
                    }
                }
            }
            else
            {
                // A missing tab is reported and the file closed without any backup or database
                // change.
                MessageBox.Show("Seite \"" + strTab + "\" nicht vorhanden", "FEHLER");
                objExcel.closeFile(true);
                return;
            }
            objExcel.closeFile(true);

            // Only an error-free sheet leads to the backup and the database update.
            if (strFehl == string.Empty)
            {
                string strPfadSicherung = DBCode.GetDBF() + "BACKUP";
                if (!Directory.Exists(strPfadSicherung)) { Directory.CreateDirectory(strPfadSicherung); }
                // Each run gets its own folder, e.g. BACKUP\UpdateIShopKategorien_20240131_142501,
                // so earlier backups are not overwritten.
                strPfadSicherung = strPfadSicherung + "\\UpdateIShopKategorien_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
                if (!Directory.Exists(strPfadSicherung)) { Directory.CreateDirectory(strPfadSicherung); }

                if (!Directory.Exists(strPfadSicherung + "\\ALT")) { Directory.CreateDirectory(strPfadSicherung + "\\ALT"); }
                if (!Directory.Exists(strPfadSicherung + "\\NEU")) { Directory.CreateDirectory(strPfadSicherung + "\\NEU"); }

                // The unchanged table is copied to ALT before any record is edited.
                File.Copy(DBCode.GetDBF() + "ISHOPKAT.DBF", strPfadSicherung + "\\ALT\\ISHOPKAT.DBF");

                using (DBDatei db_filIShopKat = new DBDatei("ISHOPKAT"))
                {
                    // If the table cannot be opened or selected, no record is changed, but the NEU
                    // copy and the completion message still follow.
                    if (db_filIShopKat.isValid() && db_filIShopKat.select("ISHOPKAT") == DBCode.__r4success)
                    {
                        foreach (KeyValuePair<string, string> kvp in slKatName)
                        {
                            strID = kvp.Key;
                            strName = kvp.Value;

                            // The record key is the four-digit ID plus "00", e.g. ID "0123" is
                            // looked up as "012300"; IDs with no such record are skipped without
                            // notice.
                            if (db_filIShopKat.HISSeek(strID + "00") == DBCode.__r4success)
                            {
                                // The name is written only when the lock succeeds; unlock is
                                // called in both cases.
                                if (db_filIShopKat.HISLock()) { db_filIShopKat.Put("TEXT", strName); }
                                db_filIShopKat.unlock();
                            }
                        }
                    }
                    if (db_filIShopKat.isValid()) { db_filIShopKat.close(); }
                }

                // The edited table is copied to NEU, so ALT and NEU together show the change.
                File.Copy(DBCode.GetDBF() + "ISHOPKAT.DBF", strPfadSicherung + "\\NEU\\ISHOPKAT.DBF");

                MessageBox.Show("Funktion \"Update IShop Kategorien\" beendet!");
                
            }
            else { MessageBox.Show(strFehl); }
        }

        /// <summary>
        /// Returns true only for a string of exactly four decimal digits.
        /// </summary>
        private static bool cyvimex_ImportWG_IstWGNummer(string strNummer)
        {
            // Every digit character is removed, and an empty remainder means no other character
            // was present: "0815" gives "" and true, "08A5" gives "A" and false, "081" fails on
            // length.
            return (strNummer.Length == 4 && strNummer.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "").Replace("4", "").Replace("5", "").Replace("6", "").Replace("7", "").Replace("8", "").Replace("9", "") == string.Empty);
        }
        #endregion   //cyvimex: Update IShop Kategorien

        #region "Korrektur ARTCUSTC"

        /// <summary>
        /// Finds ARTCUSTC records whose ID comes from OR_CUSTP for a firm that has no OR_ARTIK
        /// record for the article, and deletes them when bLoeschen is true. With bLoeschen false it
        /// only collects what would be deleted, while still making the ALT and NEU backups.
        /// </summary>
        public static void cyvimex_Korrektur_ARTCUSTC(bool bLoeschen)
        {
            // Maps each number from OR_CUSTP to the firm of the first record it appeared in; later
            // firms for the same number are ignored.
            SortedList<string, string> slIArtNr_ZuFirma = new SortedList<string, string>();
            //Aus OR_CUSTP: Firma mit den betroffenen IArtNr
            //Löschen fälschlich entstandener Sätze und Ermittlung aller möglichen neuen Zuordnungen pro Artikel
            SortedList<string, List<string>> slstrFirma_mBetroffenIArtNr = new SortedList<string, List<string>>();
            // Article number to the IDs judged wrong for it; an article gets its key here before
            // it gets one in slstrIArtNr_mKorrekt.
            SortedList<string, List<string>> slstrIArtNr_mGeloescht = new SortedList<string, List<string>>();
            // Article number to every ID that counts as correct for it, built once per article the
            // first time a wrong ID is found.
            SortedList<string, List<string>> slstrIArtNr_mKorrekt = new SortedList<string, List<string>>();



            string strArtNr;
            string strFirma;
            string strIArtNr;
            // Backup folder BACKUP\Korrektur_ARTCUSTC_<timestamp> with ALT and NEU subfolders; it
            // is created before any table is opened.
            string strPfadSicherung = DBCode.GetDBF() + "BACKUP";
            if (!Directory.Exists(strPfadSicherung)) { Directory.CreateDirectory(strPfadSicherung); }
            strPfadSicherung = strPfadSicherung + "\\Korrektur_ARTCUSTC_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
            if (!Directory.Exists(strPfadSicherung)) { Directory.CreateDirectory(strPfadSicherung); }

            if (!Directory.Exists(strPfadSicherung + "\\ALT")) { Directory.CreateDirectory(strPfadSicherung + "\\ALT"); }
            if (!Directory.Exists(strPfadSicherung + "\\NEU")) { Directory.CreateDirectory(strPfadSicherung + "\\NEU"); }

            File.Copy(DBCode.GetDBF() + "ARTCUSTC.DBF", strPfadSicherung + "\\ALT\\ARTCUSTC.DBF");

            using (DBDatei db_filCustP = new DBDatei("OR_CUSTP"))
            {

                // First pass: reads all of OR_CUSTP into the two lookup lists before ARTCUSTC is
                // touched.
                if (db_filCustP.isValid() && db_filCustP.select("OR_CUSTP") == DBCode.__r4success)
                {
                    //Tabelle einlesen
                    db_filCustP.HISTop();
                    while (!db_filCustP.eof())
                    {
                        // FIRMA is read untrimmed with GetStr, while the numbers are trimmed;
                        // later firm lookups use GetStr as well so the keys compare the same way.
                        strFirma = db_filCustP.GetStr("FIRMA");
                        strIArtNr = db_filCustP.GetTrim("CST_IARTNR");
                        if (strFirma != string.Empty && strIArtNr != string.Empty)
                        {
                            // Both the CST_IARTNR and the CST_ARTNR field feed the same maps, so
                            // either kind of number is recognised in ARTCUSTC.
                            if (!slIArtNr_ZuFirma.ContainsKey(strIArtNr)) { slIArtNr_ZuFirma.Add(strIArtNr, strFirma); }
                            if (!slstrFirma_mBetroffenIArtNr.ContainsKey(strFirma)) { slstrFirma_mBetroffenIArtNr.Add(strFirma, new List<string>()); }
                            if (!slstrFirma_mBetroffenIArtNr[strFirma].Contains(strIArtNr)) { slstrFirma_mBetroffenIArtNr[strFirma].Add(strIArtNr); }
                        }
                        strIArtNr = db_filCustP.GetTrim("CST_ARTNR");
                        if (strFirma != string.Empty && strIArtNr != string.Empty)
                        {
                            if (!slIArtNr_ZuFirma.ContainsKey(strIArtNr)) { slIArtNr_ZuFirma.Add(strIArtNr, strFirma); }
                            if (!slstrFirma_mBetroffenIArtNr.ContainsKey(strFirma)) { slstrFirma_mBetroffenIArtNr.Add(strFirma, new List<string>()); }
                            if (!slstrFirma_mBetroffenIArtNr[strFirma].Contains(strIArtNr)) { slstrFirma_mBetroffenIArtNr[strFirma].Add(strIArtNr); }
                        }
                        // Advances to the next OR_CUSTP record; the loop ends at end of file.
                        db_filCustP.HISSkip();
                    }
                }
                if (db_filCustP.isValid()) { db_filCustP.close(); }
            }

            //Nach den IArtNr suchen
            using (DBDatei db_filArtCustC = new DBDatei("ARTCUSTC"))
            using (DBDatei db_filOrArtik = new DBDatei("OR_ARTIK"))
            {
                // Second pass needs both ARTCUSTC and OR_ARTIK open; if either fails, nothing is
                // deleted, but the NEU copy is still made.
                if (db_filArtCustC.isValid() && db_filArtCustC.select() == DBCode.__r4success
                    && db_filOrArtik.isValid() && db_filOrArtik.select("OR_ARTIK") == DBCode.__r4success)
                {
                    strIArtNr = db_filArtCustC.GetTrim("ID");
                    db_filArtCustC.HISTop();
                    while (!db_filArtCustC.eof())
                    {
                        strIArtNr = db_filArtCustC.GetTrim("ID");
                        // Only records whose ID appears in OR_CUSTP are examined; all others are
                        // kept.
                        if (slIArtNr_ZuFirma.ContainsKey(strIArtNr))
                        {
                            strArtNr = db_filArtCustC.GetTrim("IARTNR");
                            strFirma = slIArtNr_ZuFirma[strIArtNr];
                            // The article was already judged: any ID outside its correct list is
                            // treated as wrong without another OR_ARTIK lookup.
                            if (slstrIArtNr_mKorrekt.ContainsKey(strArtNr))
                            {
                                if (!slstrIArtNr_mKorrekt[strArtNr].Contains(strIArtNr))
                                {
                                    // The indexer cannot miss here, because an article only gets a
                                    // slstrIArtNr_mKorrekt entry after its slstrIArtNr_mGeloescht
                                    // entry was created.
                                    if (!slstrIArtNr_mGeloescht[strArtNr].Contains(strIArtNr))
                                    {
                                        slstrIArtNr_mGeloescht[strArtNr].Add(strIArtNr);
                                    }
                                    // Lock, delete, unlock is done per record; with bLoeschen
                                    // false the record only counts.
                                    if (bLoeschen)
                                    {
                                        //Fehlerhaften Satz löschen
                                        db_filArtCustC.HISLock();
                                        db_filArtCustC.LoeschSatz();
                                        db_filArtCustC.unlock();
                                    }
                                }
                            }
                            else
                            {
                                // OR_ARTIK is searched with article plus firm; a hit means the
                                // firm carries the article and the record stays, and the article
                                // is not marked as judged, so its next record is checked the same
                                // way.
                                if (db_filOrArtik.HISSeek(strArtNr + strFirma) != DBCode.__r4success)
                                {
                                    //Da geht was nicht, Satz löschen
                                    if (!slstrIArtNr_mGeloescht.ContainsKey(strArtNr))
                                    {
                                        // First wrong ID for this article: both its lists start
                                        // here.
                                        slstrIArtNr_mGeloescht.Add(strArtNr, new List<string>());
                                    }
                                    if (!slstrIArtNr_mGeloescht[strArtNr].Contains(strIArtNr))
                                    {
                                        slstrIArtNr_mGeloescht[strArtNr].Add(strIArtNr);
                                    }

                                    if (bLoeschen)
                                    {
                                        db_filArtCustC.HISLock();
                                        db_filArtCustC.LoeschSatz();
                                        db_filArtCustC.unlock();
                                    }


                                    //Korrekte IArtNr suchen
                                    slstrIArtNr_mKorrekt.Add(strArtNr, new List<string>());
                                    // The seek result is not checked; the loop below decides by
                                    // comparing the IARTNR field with the article number.
                                    db_filOrArtik.HISSeek(strArtNr);
                                    while (db_filOrArtik.GetStr("IARTNR") == strArtNr)
                                    {
                                        // For every firm that carries the article and also appears
                                        // in OR_CUSTP, all of that firm's OR_CUSTP numbers become
                                        // correct IDs. Example: IDs X of F1 and Y of F2 on article
                                        // A, with OR_ARTIK only holding A for F2: X is wrong, and
                                        // Y is in F2's list and is kept.
                                        if (db_filOrArtik.GetTrim("FIRMA") != string.Empty && slstrFirma_mBetroffenIArtNr.ContainsKey(db_filOrArtik.GetStr("FIRMA")))
                                        {
                                            //In ganz schlechtem Programmierstil:
                                            //Suche nach allen IArtNr für Lieferant
                                            foreach (string s in slstrFirma_mBetroffenIArtNr[db_filOrArtik.GetStr("FIRMA")])
                                            {
                                                if (!slstrIArtNr_mKorrekt[strArtNr].Contains(s)) { slstrIArtNr_mKorrekt[strArtNr].Add(s); }
                                            }
                                        }
                                        db_filOrArtik.HISSkip();
                                    }
                                }
                            }
                        }
                        db_filArtCustC.HISSkip();
                    }

                    // The table is packed only when something was found and deletion was
                    // requested; the non-short-circuit & evaluates both sides, which has no side
                    // effect here.
                    if (slstrIArtNr_mGeloescht.Count > 0 & bLoeschen)
                    {
                        db_filArtCustC.pack();
                    }
                }
                if (db_filArtCustC.isValid()) { db_filArtCustC.close(); }
                if (db_filOrArtik.isValid()) { db_filOrArtik.close(); }
            }

            // The NEU copy is made after pack and after both handles are closed.
            File.Copy(DBCode.GetDBF() + "ARTCUSTC.DBF", strPfadSicherung + "\\NEU\\ARTCUSTC.DBF");

            // For each wrong ID: which firms its article's correct IDs belong to, and how often.
            SortedList<string, SortedList<string, int>> slstrIArtNr_slstrFirma_Anzahhl = new SortedList<string, SortedList<string, int>>();
            // For each wrong ID: the number of articles it was judged wrong for.
            SortedList<string, int> slstrIArtNr_Anzahhl = new SortedList<string, int>();
            List<string> slstrFirma_Ausgegeben = new List<string>();

            foreach (KeyValuePair<string, List<string>> kvp in slstrIArtNr_mGeloescht)
            {
                strArtNr = kvp.Key;

                foreach (string s in kvp.Value)
                {
                    // Reset per wrong ID and article, so each firm is counted at most once for
                    // that pair, even if the firm has several correct IDs.
                    slstrFirma_Ausgegeben.Clear();
                    if (!slstrIArtNr_slstrFirma_Anzahhl.ContainsKey(s)) { slstrIArtNr_slstrFirma_Anzahhl.Add(s, new SortedList<string, int>()); }

                    // Every article key in slstrIArtNr_mGeloescht also has a correct list, so this
                    // indexer always finds it.
                    foreach (string z in slstrIArtNr_mKorrekt[strArtNr])
                    {
                        // Every ID in a correct list came from a firm list filled in the first
                        // pass, and each such ID is also a key in slIArtNr_ZuFirma.
                        strFirma = slIArtNr_ZuFirma[z];
                        if (!slstrFirma_Ausgegeben.Contains(strFirma))
                        {
                            if (!slstrIArtNr_slstrFirma_Anzahhl[s].ContainsKey(strFirma))
                            {
                                slstrIArtNr_slstrFirma_Anzahhl[s].Add(strFirma, 0);
                            }
                            slstrIArtNr_slstrFirma_Anzahhl[s][strFirma] += 1;
                            slstrFirma_Ausgegeben.Add(strFirma);
                        }
                    }

                    // Counts one for each article under which this ID was judged wrong.
                    if (!slstrIArtNr_Anzahhl.ContainsKey(s)) { slstrIArtNr_Anzahhl.Add(s, 0); }
                    slstrIArtNr_Anzahhl[s] += 1;
                }

            }
        }

        #endregion

        #region "Korrektur EAN12"

        /// <summary>
        /// Checks the EAN codes of every article in EAN_CODE, writing protocol, hint and error CSV
        /// files into the backup folder. Suitable cases are passed on to the cleanup step, and
        /// seven tables are copied before and after. The returned count is the value of iAnzahl,
        /// which stays at zero in the code shown here.
        /// </summary>
        public static int cyvimex_Korrektur_EAN12()
        {
            int iAnzahl = 0;

            //Sicherungspfade
            string strPfadSicherung;
            //Die anzuzeigende Gesamtanzahl zu korrigierender Artikel
            int iCountGesamt, iZaehler, iProtokoll;

            strPfadSicherung = DBCode.GetDBF() + "BACKUP";
            if (!Directory.Exists(strPfadSicherung)) { Directory.CreateDirectory(strPfadSicherung); }
            // The trailing backslash lets the file names below be appended directly, e.g.
            // strPfadSicherung + "ALT\\ARTDAT.DBF".
            strPfadSicherung = strPfadSicherung + "\\Korrektur_EAN12_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + "\\";
            if (!Directory.Exists(strPfadSicherung)) { Directory.CreateDirectory(strPfadSicherung); }

            if (!Directory.Exists(strPfadSicherung + "ALT")) { Directory.CreateDirectory(strPfadSicherung + "ALT"); }
            if (!Directory.Exists(strPfadSicherung + "NEU")) { Directory.CreateDirectory(strPfadSicherung + "NEU"); }

            HISForm.Tools.AI_WaitForm objWaitForm = new HISForm.Tools.AI_WaitForm();
            // NoEscape is set before Show and the form stays open until the NEU copies are made.
            objWaitForm.NoEscape = true;
            objWaitForm.Text = string.Format("cyvimex Korrektur EAN12");
            objWaitForm.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            objWaitForm.m_LbText.Text = "";
            objWaitForm.Show();

            // The label names the file being copied and Refresh repaints it, because the copies
            // run on the UI thread without a message loop.
            objWaitForm.m_LbText.Text = "Sicherung ARTDAT.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "ARTDAT.DBF", strPfadSicherung + "ALT\\ARTDAT.DBF");

            objWaitForm.m_LbText.Text = "Sicherung ARTIKEL.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "ARTIKEL.DBF", strPfadSicherung + "ALT\\ARTIKEL.DBF");

            objWaitForm.m_LbText.Text = "Sicherung EAN_CODE.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "EAN_CODE.DBF", strPfadSicherung + "ALT\\EAN_CODE.DBF");

            objWaitForm.m_LbText.Text = "Sicherung MANPRGR.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "MANPRGR.DBF", strPfadSicherung + "ALT\\MANPRGR.DBF");

            objWaitForm.m_LbText.Text = "Sicherung PREISGRP.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "PREISGRP.DBF", strPfadSicherung + "ALT\\PREISGRP.DBF");

            objWaitForm.m_LbText.Text = "Sicherung ISHOPART.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "ISHOPART.DBF", strPfadSicherung + "ALT\\ISHOPART.DBF");

            objWaitForm.m_LbText.Text = "Sicherung OR_ARTGR.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "OR_ARTGR.DBF", strPfadSicherung + "ALT\\OR_ARTGR.DBF");




            // Shared by all three log files so that the files of one run can be matched.
            string strZeitstempel = DateTime.Now.ToString("yyyyMMd_HHmmss");
            // Protocol, hint and error lines all start with article number and stock; the header
            // is flushed at once so a file exists even if the run stops early.
            StreamWriter swProtokoll = new StreamWriter(strPfadSicherung + "Korrektur_EAN12_Protokoll_" + strZeitstempel + ".csv", false, Encoding.Default);
            swProtokoll.WriteLine("IARTNR;BESTAND;PROTOKOLLTEXT");
            swProtokoll.Flush();
            StreamWriter swHinweis = new StreamWriter(strPfadSicherung + "Korrektur_EAN12_Hinweis_" + strZeitstempel + ".csv", false, Encoding.Default);
            swHinweis.WriteLine("IARTNR;BESTAND;HINWEISTEXT");
            swHinweis.Flush();
            StreamWriter swFehler = new StreamWriter(strPfadSicherung + "Korrektur_EAN12_Fehler" + strZeitstempel + ".csv", false, Encoding.Default);
            swFehler.WriteLine("IARTNR;BESTAND;FEHLERTEXT");
            swFehler.Flush();



            DBDatei ARTDAT = new DBDatei("ARTDAT");
            DBDatei ARTIKEL = new DBDatei("ARTIKEL");
            DBDatei EAN_CODE = new DBDatei("EAN_CODE");
            // EAN_CODE is opened a second time so code lookups during the check do not move the
            // first handle, which is walking the table article by article.
            DBDatei EAN_CODE2 = new DBDatei("EAN_CODE");
            DBDatei ISHOPART = new DBDatei("ISHOPART");
            DBDatei OR_ARTGR = new DBDatei("OR_ARTGR");
            DBDatei OR_ARTIK = new DBDatei("OR_ARTIK");

            // All seven handles must open and select their order; otherwise no article is checked,
            // but handles are still closed and the NEU copies still made.
            if (ARTDAT.isValid() && ARTDAT.select("ARTDAT") == DBCode.__r4success && ARTIKEL.isValid() && ARTIKEL.select("IARTNR") == DBCode.__r4success
                && EAN_CODE.isValid() && EAN_CODE.select("EAN_IART") == DBCode.__r4success && EAN_CODE2.isValid() && EAN_CODE2.select("EAN_CODE") == DBCode.__r4success
                && ISHOPART.isValid() && ISHOPART.select("ISHOPART") == DBCode.__r4success && OR_ARTGR.isValid() && OR_ARTGR.select("OR_ARTG2") == DBCode.__r4success
                && OR_ARTIK.isValid() && OR_ARTIK.select("OR_ARTIK") == DBCode.__r4success)
            {
                ARTDAT.SetAutoAZ(false);
                OR_ARTGR.SetAutoAZ(false);

                iCountGesamt = EAN_CODE.recCount();
                // Progress step from the record count, using integer division: 120000 records give
                // 120000/5000*10 = 240; counts below 5000 give 0, and Math.Max raises that to 1 so
                // the modulo below never divides by zero.
                iProtokoll = Math.Max(1, (iCountGesamt / 5000) * 10);
                iZaehler = 0;


                /****  Formular-Setup  ****/
                objWaitForm.setRange(iZaehler, iCountGesamt, 1);
                // Progress starts at the minimum set by setRange just above.
                objWaitForm.m_ProgressBar.Value = objWaitForm.m_ProgressBar.Minimum;


                /***********************/

                string strIArtNr = "";
                string strGroeP, strEAN;

                #region Einlesen der Tabelle EAN_CODE - Groesse und Pos zusammenführen

                // Size to first EAN seen for the article currently being read; it is cleared each
                // time an article has been checked.
                SortedList<string, string> slistGroePos_EAN = new SortedList<string, string>();
                // Article to the sizes with a 12-digit EAN; the two lists below do the same for 13
                // digits and any other length. They are filled for all articles and are not used
                // again in this method.
                SortedList<string, List<string>> strIArtNr_mVon12EANTeilung = new SortedList<string, List<string>>();
                SortedList<string, List<string>> strIArtNr_mVon13EANTeilung = new SortedList<string, List<string>>();
                SortedList<string, List<string>> strIArtNr_mSonstigeLaengenEAN = new SortedList<string, List<string>>();



                // A deleted first record is skipped before the loop reads it.
                EAN_CODE.top();
                if (EAN_CODE.deleted()) { EAN_CODE.HISSkip(); }

                while (!EAN_CODE.eof())
                {
                    // The records are expected in article order: when the number changes, the
                    // previous article's group is complete and is checked before the new article's
                    // first record is read.
                    if (strIArtNr != string.Empty && EAN_CODE.GetTrim("IARTNR") != strIArtNr)
                    {
                        //Auswertung des Artikels
                        cyvimex_Korrektur_EAN12_Pruefung(strIArtNr, slistGroePos_EAN, ref ARTIKEL, ref ARTDAT, ref EAN_CODE2, ref ISHOPART,
                            ref OR_ARTGR, ref OR_ARTIK, ref swProtokoll, ref swHinweis, ref swFehler);
                        slistGroePos_EAN.Clear();
                    }

                    strIArtNr = EAN_CODE.GetTrim("IARTNR");
                    strGroeP = EAN_CODE.GetTrim("GROESSE");
                    strEAN = EAN_CODE.GetTrim("CODE");
                    // Counts records, not articles, matching iCountGesamt for the progress bar.
                    iZaehler++;

                    // The display is updated on the first record, on every record for small tables
                    // under 1000, and otherwise every iProtokoll records.
                    if (iZaehler == 1 || iCountGesamt < 1000 || iZaehler % iProtokoll == 0)
                    {
                        objWaitForm.m_ProgressBar.Value = iZaehler;
                        objWaitForm.m_LbText.Text = strIArtNr;
                        objWaitForm.Refresh();
                    }

                    // If a size appears twice for an article, only the first EAN is kept for the
                    // check.
                    if (!slistGroePos_EAN.ContainsKey(strGroeP))
                    {
                        slistGroePos_EAN.Add(strGroeP, strEAN);
                    }

                    // Each size is grouped by EAN length, e.g. "400123456789" goes to the 12 list
                    // and "4001234567895" to the 13 list.
                    switch (strEAN.Length)
                    {
                        case 12:
                            if (!strIArtNr_mVon12EANTeilung.ContainsKey(strIArtNr))
                            {
                                strIArtNr_mVon12EANTeilung.Add(strIArtNr, new List<string>());
                            }
                            if (!strIArtNr_mVon12EANTeilung[strIArtNr].Contains(strGroeP))
                            {
                                strIArtNr_mVon12EANTeilung[strIArtNr].Add(strGroeP);
                            }
                            break;
                        case 13:
                            if (!strIArtNr_mVon13EANTeilung.ContainsKey(strIArtNr))
                            {
                                strIArtNr_mVon13EANTeilung.Add(strIArtNr, new List<string>());
                            }
                            if (!strIArtNr_mVon13EANTeilung[strIArtNr].Contains(strGroeP))
                            {
                                strIArtNr_mVon13EANTeilung[strIArtNr].Add(strGroeP);
                            }
                            break;
                        default:
                            if (!strIArtNr_mSonstigeLaengenEAN.ContainsKey(strIArtNr))
                            {
                                strIArtNr_mSonstigeLaengenEAN.Add(strIArtNr, new List<string>());
                            }
                            if (!strIArtNr_mSonstigeLaengenEAN[strIArtNr].Contains(strGroeP))
                            {
                                strIArtNr_mSonstigeLaengenEAN[strIArtNr].Add(strGroeP);
                            }
                            break;
                    }


                    EAN_CODE.HISSkip();
                }

                // No later record triggers a change for the last article, so the same condition is
                // tested once more after the loop.
                if (strIArtNr != string.Empty && EAN_CODE.GetTrim("IARTNR") != strIArtNr)
                {
                    //Auswertung des letzten Artikels
                    cyvimex_Korrektur_EAN12_Pruefung(strIArtNr, slistGroePos_EAN, ref ARTIKEL, ref ARTDAT, ref EAN_CODE2,
                        ref ISHOPART, ref OR_ARTGR, ref OR_ARTIK, ref swProtokoll, ref swHinweis, ref swFehler);
                    slistGroePos_EAN.Clear();
                }

                #endregion


            }

            // Each handle is closed only if valid, then disposed; the null checks are always met
            // because all seven were created above.
            if (ARTDAT != null)
            {
                if (ARTDAT.isValid()) { ARTDAT.close(); }
                ARTDAT.Dispose();
            }
            if (ARTIKEL != null)
            {
                if (ARTIKEL.isValid()) { ARTIKEL.close(); }
                ARTIKEL.Dispose();
            }
            if (EAN_CODE != null)
            {
                if (EAN_CODE.isValid()) { EAN_CODE.close(); }
                EAN_CODE.Dispose();
            }
            if (EAN_CODE2 != null)
            {
                if (EAN_CODE2.isValid()) { EAN_CODE2.close(); }
                EAN_CODE2.Dispose();
            }
            if (ISHOPART != null)
            {
                if (ISHOPART.isValid()) { ISHOPART.close(); }
                ISHOPART.Dispose();
            }
            if (OR_ARTGR != null)
            {
                if (OR_ARTGR.isValid()) { OR_ARTGR.close(); }
                OR_ARTGR.Dispose();
            }
            if (OR_ARTIK != null)
            {
                if (OR_ARTIK.isValid()) { OR_ARTIK.close(); }
                OR_ARTIK.Dispose();
            }

            // The logs are closed before the NEU copies, so they are complete on disk.
            swProtokoll.Close();
            swProtokoll.Dispose();
            swHinweis.Close();
            swHinweis.Dispose();
            swFehler.Close();
            swFehler.Dispose();

            // The same seven tables are copied to NEU after all changes.
            objWaitForm.m_LbText.Text = "Sicherung ARTDAT.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "ARTDAT.DBF", strPfadSicherung + "NEU\\ARTDAT.DBF");

            objWaitForm.m_LbText.Text = "Sicherung ARTIKEL.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "ARTIKEL.DBF", strPfadSicherung + "NEU\\ARTIKEL.DBF");

            objWaitForm.m_LbText.Text = "Sicherung EAN_CODE.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "EAN_CODE.DBF", strPfadSicherung + "NEU\\EAN_CODE.DBF");

            objWaitForm.m_LbText.Text = "Sicherung MANPRGR.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "MANPRGR.DBF", strPfadSicherung + "NEU\\MANPRGR.DBF");

            objWaitForm.m_LbText.Text = "Sicherung PREISGRP.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "PREISGRP.DBF", strPfadSicherung + "NEU\\PREISGRP.DBF");

            objWaitForm.m_LbText.Text = "Sicherung ISHOPART.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "ISHOPART.DBF", strPfadSicherung + "NEU\\ISHOPART.DBF");

            objWaitForm.m_LbText.Text = "Sicherung OR_ARTGR.DBF";
            objWaitForm.Refresh();
            File.Copy(DBCode.GetDBF() + "OR_ARTGR.DBF", strPfadSicherung + "NEU\\OR_ARTGR.DBF");






            objWaitForm.Close();
            objWaitForm.Dispose();

            return iAnzahl;
        }

        /// <summary>
        /// Checks one article's EANs, logs problems, and, if the codes allow a correction,
        /// determines which other article holds its EAN13 codes. It then calls the cleanup step.
        /// The handles are shared with the caller, so every seek here moves their positions, and
        /// EAN_CODE2 must be back in EAN_CODE order when the method returns.
        /// </summary>
        private static void cyvimex_Korrektur_EAN12_Pruefung(string strIArtNr, SortedList<string, string> slistGroePos_EAN,
            ref DBDatei ARTIKEL, ref DBDatei ARTDAT, ref DBDatei EAN_CODE2, ref DBDatei ISHOPART, ref DBDatei OR_ARTGR, ref DBDatei OR_ARTIK,
            ref StreamWriter swProtokoll, ref StreamWriter swHinweis, ref StreamWriter swFehler)
        {
            // Appended to the article number to find its stock record in ARTDAT.
            string strSumZei = AI_Einstellungen.SumZeiFIL();
            string strArtNrIn;
            string strArtNrOut;

            int iCodeLen;
            // Set once any EAN of the article has a length other than 12 or 13 and never reset for
            // this article.
            bool bEANFehler = false;

            // EAN length to the distinct EANs of that length, used to spot the same code stored
            // once with and once without a leading zero.
            SortedList<int, List<string>> slstrLenEAN_mslEAN = new SortedList<int, List<string>>();
            // Size to padded EAN for sizes of the other article that lack a record but whose EAN
            // exists nowhere yet; passed to the cleanup.
            SortedList<string, string> slPos_EAN_Ergaenzt = new SortedList<string, string>();

            string strEAN;
            //Bestand
            int iGR = 0;
            // Stock is the sum of fields BGR1 to BGR39; an article without an ARTDAT record logs a
            // stock of 0.
            if (ARTDAT.HISSeek(strIArtNr + strSumZei) == DBCode.__r4success)
            {
                for (int iPos = 1; iPos < 40; iPos++)
                {
                    iGR += ARTDAT.GetInt("BGR" + iPos.ToString());
                }
            }

            int iGGIn;
            string strPosIn;
            string strArtNrErstellt = "";
            string strArtNrErstellt_Pos = "";

            // An article missing from ARTIKEL is only logged as an error; no further check or
            // cleanup runs for it.
            if (ARTIKEL.HISSeek(strIArtNr) == DBCode.__r4success)
            {
                iGGIn = ARTIKEL.GetInt("GROESS");
                strPosIn = AI_Einstellungen.ArtikelMitMaske(ARTIKEL.GetTrim("ARTIKEL_NR"));
            }
            else
            {
                swFehler.WriteLine(strIArtNr + ";" + iGR + ";Fehlender DS in ARTIKEL");
                swFehler.Flush();
                return;
            }

            //Prüfung IARTNR in OR_ARTIK, OR_ARTGR
            SortedList<string, int> slIArtNr_Firma_bOK = new SortedList<string, int>();
            // Firm status: 0 when the firm appears only in OR_ARTIK, 1 when in both OR_ARTIK and
            // OR_ARTGR, -1 when only in OR_ARTGR. Example: F1 in both and F2 only in OR_ARTGR
            // gives F1=1 and F2=-1.
            OR_ARTIK.HISSeek(strIArtNr);
            while (OR_ARTIK.GetTrim("IARTNR") == strIArtNr && !OR_ARTIK.eof())
            {
                strArtNrOut = OR_ARTIK.GetTrim("FIRMA");
                if (!slIArtNr_Firma_bOK.ContainsKey(strArtNrOut)) { slIArtNr_Firma_bOK.Add(strArtNrOut, 0); }

                OR_ARTIK.HISSkip();
            }
            OR_ARTGR.HISSeek(strIArtNr);
            while (OR_ARTGR.GetTrim("IARTNR") == strIArtNr && !OR_ARTGR.eof())
            {
                strArtNrOut = OR_ARTGR.GetTrim("FIRMA");
                if (slIArtNr_Firma_bOK.ContainsKey(strArtNrOut))
                {
                    if (slIArtNr_Firma_bOK[strArtNrOut] == 0) { slIArtNr_Firma_bOK[strArtNrOut] = 1; }
                }
                else
                {
                    slIArtNr_Firma_bOK.Add(strArtNrOut, -1);
                }
                OR_ARTGR.HISSkip();
            }

            //Prüfung der EANs
            List<string> slStrGrPos_mEanDoppelt = new List<string>();
            // Sizes are visited in string order of their key, so which size's code is flagged as
            // the repeat depends on that order.
            foreach (KeyValuePair<string, string> kvp in slistGroePos_EAN)
            {
                iCodeLen = kvp.Value.Length;
                // Codes of any other length make the article unfit for correction, and they are
                // not added to the duplicate list.
                bEANFehler = bEANFehler || (iCodeLen != 12 && iCodeLen != 13);
                if (!slstrLenEAN_mslEAN.ContainsKey(iCodeLen)) { slstrLenEAN_mslEAN.Add(iCodeLen, new List<string>()); }
                // An identical code of the same length on another size is a duplicate.
                if (!slstrLenEAN_mslEAN[iCodeLen].Contains(kvp.Value))
                {
                    bool bEanVerdoppelt = false;
                    if (iCodeLen == 12)
                    {
                        // Example: "400123456789" on size 1 and "0400123456789" on size 2: the
                        // 13-digit code minus its first digit matches the 12-digit code, so the
                        // second is a duplicate, and so is the reverse order via "0" + code.
                        bEanVerdoppelt = (slstrLenEAN_mslEAN.ContainsKey(13) && slstrLenEAN_mslEAN[13].Contains("0" + kvp.Value));
                    }
                    else if (iCodeLen == 13)
                    {
                        bEanVerdoppelt = (slstrLenEAN_mslEAN.ContainsKey(12) && slstrLenEAN_mslEAN[12].Contains(kvp.Value.Substring(1)));
                    }
                    if (!bEanVerdoppelt)
                    {
                        slstrLenEAN_mslEAN[iCodeLen].Add(kvp.Value);
                    }
                    else
                    {
                        // Duplicates are logged only for 12- and 13-digit codes; a duplicate is
                        // never added to the length list.
                        if (iCodeLen == 12 || iCodeLen == 13)
                        {
                            if (!slStrGrPos_mEanDoppelt.Contains(kvp.Value)) { slStrGrPos_mEanDoppelt.Add(kvp.Value); }
                        }
                    }
                }
                else
                {
                    if (iCodeLen == 12 || iCodeLen == 13)
                    {
                        if (!slStrGrPos_mEanDoppelt.Contains(kvp.Value)) { slStrGrPos_mEanDoppelt.Add(kvp.Value); }
                    }
                }
            }

            strArtNrOut = "";
            // All duplicate codes of the article go into one comma-separated error line.
            if (slStrGrPos_mEanDoppelt.Count > 0)
            {
                foreach (string s in slStrGrPos_mEanDoppelt)
                {
                    strArtNrOut = (strArtNrOut + s + ",");
                }
                strArtNrOut = strArtNrOut.TrimEnd(',');
                swFehler.WriteLine(strIArtNr + ";" + iGR + ";Doppelte EAN innerhalb des Artikels (" + strArtNrOut + ")");
                swFehler.Flush();
            }
            if (bEANFehler)
            {
                swFehler.WriteLine(strIArtNr + ";" + iGR + ";EAN mit Länge ungleich 12 oder 13");
                swFehler.Flush();
            }

            //Prüfung Artikelkorrektur notwendig
            if (!(
                (slStrGrPos_mEanDoppelt.Count > 0 || bEANFehler || !slstrLenEAN_mslEAN.ContainsKey(12))
                ))
            {
                // Reached only when the article has no duplicate code, no bad length and at least
                // one 12-digit EAN.
                List<string> slstrIArtNr_mFalscheEAN = new List<string>();
                // Stays true only if every padded EAN already has a record somewhere in EAN_CODE.
                bool bAlleSindDa = true;
                // Turns false as soon as a padded EAN is found on a different article.
                bool bKorrektDa = true;
                List<int> slGroePos_Korrigiert = new List<int>();
                SortedList<string, string> slPos_EAN_Korrigiert = new SortedList<string, string>();
                foreach (KeyValuePair<string, string> kvp in slistGroePos_EAN)
                {
                    // A 12-digit code gets one leading zero, e.g. "400123456789" becomes
                    // "0400123456789"; 13-digit codes stay as they are.
                    strEAN = kvp.Value.PadLeft(13, '0');
                    // EAN_CODE2 is in code order here, so all records with this code follow one
                    // another.
                    if (EAN_CODE2.HISHartSeek(strEAN) == DBCode.__r4success)
                    {
                        while (EAN_CODE2.GetTrim("CODE") == strEAN)
                        {
                            if (EAN_CODE2.GetTrim("IARTNR") != strIArtNr)
                            {
                                // The code is held by another article; that article's number is
                                // collected once.
                                bKorrektDa = false;
                                strArtNrIn = EAN_CODE2.GetTrim("IARTNR");
                                if (!slstrIArtNr_mFalscheEAN.Contains(strArtNrIn))
                                { slstrIArtNr_mFalscheEAN.Add(strArtNrIn); }
                            }
                            EAN_CODE2.HISSkip();
                        }
                    }
                    else
                    {
                        // The padded code exists on no article; it is remembered per size as a
                        // code that could be added.
                        slPos_EAN_Korrigiert.Add(kvp.Key, strEAN);
                        bAlleSindDa = false;
                    }
                }

                strArtNrErstellt_Pos = "";

                strArtNrOut = "";
                foreach (string s in slstrIArtNr_mFalscheEAN)
                {
                    strArtNrOut = (strArtNrOut + s + ",");
                }
                // Comma list of the other articles, used in the hint and error texts.
                strArtNrOut = strArtNrOut.Trim(',');

                // If every padded code exists only on this article, or nowhere, no other article
                // is chosen.
                if (!bKorrektDa)
                {
                    if (bAlleSindDa)
                    {
                        // All codes exist and belong to exactly one other article: that article is
                        // chosen and every size counts as corrected.
                        if (slstrIArtNr_mFalscheEAN.Count == 1)
                        {
                            strArtNrErstellt = slstrIArtNr_mFalscheEAN[0];
                            if (ARTIKEL.HISSeek(slstrIArtNr_mFalscheEAN[0]) == DBCode.__r4success)
                            {
                                strArtNrErstellt_Pos = AI_Einstellungen.ArtikelMitMaske(ARTIKEL.GetTrim("ARTIKEL_NR"));
                            }
                            // Size keys are converted to int, so a size that is not a whole number
                            // throws a FormatException.
                            foreach (KeyValuePair<string, string> kvp in slistGroePos_EAN)
                            { slGroePos_Korrigiert.Add(Convert.ToInt32(kvp.Key)); }
                        }
                        else
                        {
                            swHinweis.WriteLine(strIArtNr + ";" + iGR + ";Alle EAN13 vorhanden aber sind auf die IArtNr " + strArtNrOut + " verteilt.");
                            swHinweis.Flush();
                        }
                    }
                    else
                    {
                        // Some codes exist nowhere: a correction is tried only if exactly one
                        // other article holds the ones that do exist.
                        if (slstrIArtNr_mFalscheEAN.Count == 1)
                        {
                            strArtNrErstellt = slstrIArtNr_mFalscheEAN[0];
                            // Stays -1 if the other article is missing from ARTIKEL, so its size
                            // grid (GROESS) cannot match a real value.
                            int iGGErstellt = -1;
                            if (ARTIKEL.HISSeek(strArtNrErstellt) == DBCode.__r4success)
                            {
                                iGGErstellt = ARTIKEL.GetInt("GROESS");
                                strArtNrErstellt_Pos = AI_Einstellungen.ArtikelMitMaske(ARTIKEL.GetTrim("ARTIKEL_NR"));
                            }
                            // The other article must use the same size grid (GROESS) for its sizes
                            // to line up with this article's sizes.
                            bool bGGOK = iGGIn == iGGErstellt;

                            if (bGGOK)
                            {
                                // Switched to article order so the other article can be looked up
                                // by article number plus size; the order is switched back at 793
                                // even after the break.
                                EAN_CODE2.select("EAN_IART");
                                //Prüfung EAN vorhanden IartNr 
                                foreach (KeyValuePair<string, string> kvp in slistGroePos_EAN)
                                {
                                    strEAN = kvp.Value.PadLeft(13, '0');
                                    if (EAN_CODE2.HISHartSeek(strArtNrErstellt + kvp.Key) == DBCode.__r4success)
                                    {
                                        // Any size where the other article holds a different code
                                        // stops the attempt for all sizes.
                                        if (EAN_CODE2.GetTrim("CODE") != strEAN)
                                        {
                                            bGGOK = false;
                                            break;
                                        }
                                        slGroePos_Korrigiert.Add(Convert.ToInt32(kvp.Key));
                                    }
                                    else
                                    {
                                        // A size missing on the other article can be added only if
                                        // its code exists nowhere; either way the size counts as
                                        // corrected.
                                        if (slPos_EAN_Korrigiert.ContainsValue(strEAN))
                                        {
                                            slPos_EAN_Ergaenzt.Add(kvp.Key, strEAN);
                                        }
                                        slGroePos_Korrigiert.Add(Convert.ToInt32(kvp.Key));
                                    }
                                }
                                EAN_CODE2.select("EAN_CODE");
                                if (bGGOK)
                                {
                                    // Missing codes that could not be placed on a free size of the
                                    // other article are listed as an error, while the correction
                                    // goes ahead.
                                    if (slPos_EAN_Korrigiert.Count > 0)
                                    {
                                        strArtNrOut = "";
                                        //Prüfung, ob es auf der falschen IArtNr auch EAN aus der Liste gibt, die nicht auf der richtigen IArtNr ergänzt werden können
                                        foreach (string s in slPos_EAN_Korrigiert.Values)
                                        {
                                            if (!slPos_EAN_Ergaenzt.ContainsValue(s)) { strArtNrOut += s + ","; }
                                        }
                                        if (strArtNrOut != string.Empty)
                                        {
                                            strArtNrOut = strArtNrOut.TrimEnd(',');
                                            swFehler.WriteLine(strIArtNr + ";" + iGR + ";Einige EAN können NICHT ergänzt werden (" + strArtNrOut + ")");
                                            swFehler.Flush();
                                        }
                                    }

                                    bAlleSindDa = true;
                                }
                                else
                                {
                                    // On a code conflict, nothing is added and no size counts as
                                    // corrected; the chosen article number is still passed on to
                                    // the cleanup.
                                    swHinweis.WriteLine(strIArtNr + ";" + iGR + ";Es sind nicht alle EAN13 auf IArtNr " + strArtNrOut + " vorhanden. Die fehlenden EAN können NICHT ergänzt werden!");
                                    slPos_EAN_Ergaenzt.Clear();
                                    slGroePos_Korrigiert.Clear();
                                }
                            }
                            else
                            {
                                // Different size grids produce only a hint, giving both GROESS
                                // values; no size is marked.
                                swHinweis.WriteLine(strIArtNr + ";" + iGR + ";Es sind nicht alle EAN13 auf IArtNr " + strArtNrOut + " vorhanden. Unterschiedlicher GG!" + iGGIn.ToString() + " / " + iGGErstellt.ToString());
                            }

                            // Flushes whichever hint line was written in this branch.
                            swHinweis.Flush();

                        }
                        else
                        {
                            // The existing codes are spread over several other articles, so no
                            // single article can be chosen.
                            swHinweis.WriteLine(strIArtNr + ";" + iGR + ";Es sind nicht alle EAN13 vorhanden. Die vorhandenen EAN13 sind auf die IArtNr " + strArtNrOut + " verteilt.");
                            swHinweis.Flush();
                        }
                    }
                }



                // Runs for every article that reached this block, including those with nothing to
                // correct; bKorrektDa and the lists tell the cleanup what was found.
                cyvimex_Korrektur_EAN12_Bereinigung(strIArtNr, strPosIn, strArtNrErstellt, strArtNrErstellt_Pos,
                    slistGroePos_EAN, slPos_EAN_Ergaenzt, slGroePos_Korrigiert, slIArtNr_Firma_bOK, iGGIn, bKorrektDa,
                    ref ARTIKEL, ref ARTDAT, ref EAN_CODE2, ref ISHOPART, ref OR_ARTGR, ref swProtokoll, ref swHinweis, ref swFehler);
                slGroePos_Korrigiert.Clear();
            }
        }



        #endregion


    }
}
