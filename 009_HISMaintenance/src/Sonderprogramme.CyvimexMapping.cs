/*
 * Runs maintenance jobs on DBDatei files. These are: deleting duplicate order entries grouped by
 * firm and manufacturer data; finding articles that share an EAN and sorting them into a deletion
 * marker or an error log; moving old customer records into a separate file; deleting all records
 * of given firms; filling empty number fields with random master data; and reindexing a file. Most
 * jobs follow one pattern: open and select the file, step through it with HISSkip, update the
 * AI_WaitForm via getWaitStep and WaitStepIt, lock a record before deleting or changing it and
 * unlock right after, then close and dispose. The two private helpers taking a DBDatei work on a
 * file the caller opened and leave closing and packing to it. Three routines return -1 when a
 * needed file cannot be opened.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Windows.Forms;

using System.Diagnostics;
using TaldeVik;
using MiroRo;
using MiroRo.Basisdaten;
using MiroRo.Verkauf;
using MiroRo.Misc;
using MiroRo.Merker;
using HISForm.Tools;
using System.IO;

namespace HISMaintenance
{
    public static partial class Sonderprogramme
    {
        /// <summary>
        /// Löscht doppelte Einträge in Bestelldateien
        /// </summary>
        private static int cyvimex_Mapping_DoppelteEintraegeLoeschen(DBDatei DATEI, string strFeldname_Firma, string strFeldname_HNr, string strFeldname_HName, string strFeldname_HISNr, List<string> listFirmen, ref AI_WaitForm wait)
        {   // DATEI ist bereits geöffnet; NICHT schließen (im Aufrufer erledigen)
            // Works in two passes. The first builds a map from firm to (manufacturer number +
            // manufacturer name) to record numbers, only for firms in listFirmen. The second keeps
            // the first record number of each group and deletes the rest. Numbers are added in
            // scan order, so the record reached first survives; e.g. a group holding records 5, 9
            // and 14 loses 9 and 14. The method always returns 1; records that cannot be
            // positioned or locked stay untouched without notice.
            int iReturn = 1;
            SortedList<string, SortedList<string, List<int>>> slEintraege = new SortedList<string, SortedList<string, List<int>>>();
            string strFirma;
            string strHerstellernummer;
            string strHerstellername;
            int iWaitStep = 1;
            int iWaitCount = 0;
            iWaitStep = GlobaleFunktionen.getWaitStep(DATEI.recCount());
            wait.setRange(0, DATEI.recCount(), iWaitStep);
            wait.Value = wait.Minimum;
            wait.MeldText = "Schritt 1/2";

            // Positions on the first record not marked as deleted before the scan starts.
            DATEI.HISTop();
            while (DATEI.deleted())
                DATEI.HISSkip();

            int iCounter = 0;
            while (!DATEI.eof())
            {   // Liste aufbauen
                GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);

                // The firm value is compared untrimmed against listFirmen, so list entries must
                // match the text GetStr returns exactly; a blank firm is never grouped.
                strFirma = DATEI.GetStr(strFeldname_Firma);
                if (strFirma.Trim() != string.Empty && listFirmen.Contains(strFirma))
                {
                    strHerstellernummer = DATEI.GetStr(strFeldname_HNr);
                    strHerstellername = DATEI.GetStr(strFeldname_HName);
                    // Records with neither a manufacturer number nor a manufacturer name are not
                    // grouped, so blank entries never count as duplicates of each other.
                    if (strHerstellernummer.Trim() != string.Empty || strHerstellername.Trim() != string.Empty)
                    {
                        if (!slEintraege.ContainsKey(strFirma))
                            slEintraege.Add(strFirma, new SortedList<string, List<int>>());
                        // The group key is number and name joined without a separator; iCounter
                        // counts each new group and later sizes the progress range of the second
                        // pass.
                        if (!slEintraege[strFirma].ContainsKey(strHerstellernummer + strHerstellername))
                        {
                            slEintraege[strFirma].Add(strHerstellernummer + strHerstellername, new List<int>());
                            iCounter++;
                        }
                        // The record number is stored so the second pass can jump back to each
                        // record with go() after the scan has finished.
                        slEintraege[strFirma][strHerstellernummer + strHerstellername].Add(DATEI.recNo());
                    }
                }

                DATEI.HISSkip();
            }

            // The second pass reports progress once per group, not per record, hence the range of
            // iCounter.
            iWaitStep = 1;
            iWaitCount = 0;
            iWaitStep = GlobaleFunktionen.getWaitStep(iCounter);
            wait.setRange(0, iCounter, iWaitStep);
            wait.Value = wait.Minimum;
            wait.MeldText = "Schritt 2/2";

            foreach (KeyValuePair<string, SortedList<string, List<int>>> kvp in slEintraege)
            {   // doppelte Records löschen
                foreach (KeyValuePair<string, List<int>> kvp2 in kvp.Value)
                {
                    GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);

                    if (kvp2.Value.Count > 1)
                    {   // doppelte Record gefunden, wir löchen alle außer dem ersten vorhandenen
                        for (int i = 1; i < kvp2.Value.Count; i++)
                        {   // [1] überspringen: beim 2. vorhandenen starten
                            // Each delete needs both a successful go() and a successful HISLock;
                            // if either fails, that duplicate stays in place and the loop moves
                            // on.
                            if (DATEI.go(kvp2.Value[i]) == DBCode.__r4success && DATEI.HISLock())
                            {
                                DATEI.LoeschSatz();
                                DATEI.unlock();
                            }
                        }

                    }
                }
            }

            return iReturn;
        } // cyvimex_Mapping_DoppelteEintraegeLoeschen


        /// <summary>
        /// Prüft auf doppelte EANs.
        /// Alle doppelten EAN, die nicht am gleichen Satz (am gleichen EAN_IART) hängen, werden angezeigt
        /// </summary>
        /// <param name="wait">Öffentliche Variable für Wartefunktionen</param>
        public static int cyvimex_EAN_CODE_Doppelt(ref AI_WaitForm wait)
        {
            //Einstellungen 
            string strSumIArtNrFIL = AI_Einstellungen.SumZeiFIL();
            // Returns -1 if any of the four files or their tags cannot be opened, otherwise 1. The
            // work runs in three phases. First, group EAN_CODE records by code to find codes
            // shared by more than one article. Second, collect every code of those articles
            // through the EAN_IART tag. Third, test each non-reference article and sort it into
            // the marker list or the error list.
            int iReturn = 1;
            string strDateiIniSettings = DBCode.GetUSER() + "HISMaintenance.ini";
            // Both flags treat 1 as true and any other value, including the default 0, as false.
            // bNichtAlleEANVorhanden lets articles whose codes the reference lacks pass into the
            // marker list; bMitBestand lets articles with stock pass.
            bool bNichtAlleEANVorhanden = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_MerkerNichtAlleEANVorhanden", 0, strDateiIniSettings) == 1 ? true : false;
            bool bMitBestand = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_MerkerMitBestand", 0, strDateiIniSettings) == 1 ? true : false;
            // Optional cut-off compared as a string against AZDAT+AZZEIT; when it is left empty,
            // no article is rejected for its age.
            string strAZDatumZeitAb = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_MerkerAZDatumZeitAb", "", strDateiIniSettings);

            // Dateien
            DBDatei DATEI_EAN = new DBDatei("EAN_CODE");
            DBDatei DATEI_ARTDAT = new DBDatei("ARTDAT");
            DBDatei DATEI_VERKAUF = new DBDatei("VERKAUF");
            DBDatei DATEI_ARTIKEL = new DBDatei("ARTIKEL");
            // The grouping loop below relies on the EAN_CODE tag delivering records with equal
            // codes next to each other; ARTDAT, VERKIDAT and ARTIKEL are later searched by article
            // number. Any failure closes what was opened and returns -1.
            if (!DATEI_EAN.isValid() || DATEI_EAN.select("EAN_CODE") != DBCode.__r4success ||
                !DATEI_ARTDAT.isValid() || DATEI_ARTDAT.select("ARTDAT") != DBCode.__r4success ||
                !DATEI_VERKAUF.isValid() || DATEI_VERKAUF.select("VERKIDAT") != DBCode.__r4success ||
                !DATEI_ARTIKEL.isValid() || DATEI_ARTIKEL.select("ARTIKEL") != DBCode.__r4success)
            {
                DBCode.Write_Prot("Eine der benötigten Dateien (EAN_CODE, ARTDAT, VERKAUF oder ARTIKEL) konnte nicht geöffnet werden!");
                if (DATEI_EAN.isValid()) DATEI_EAN.close();
                DATEI_EAN.Dispose(); DATEI_EAN = null;
                if (DATEI_ARTDAT.isValid()) DATEI_ARTDAT.close();
                DATEI_ARTDAT.Dispose(); DATEI_ARTDAT = null;
                if (DATEI_VERKAUF.isValid()) DATEI_VERKAUF.close();
                DATEI_VERKAUF.Dispose(); DATEI_VERKAUF = null;
                if (DATEI_ARTIKEL.isValid()) DATEI_ARTIKEL.close();
                DATEI_ARTIKEL.Dispose(); DATEI_ARTIKEL = null;
                return -1;
            }
            //
            int iWaitStep = 1;
            int iWaitCount = 0;
            iWaitStep = GlobaleFunktionen.getWaitStep(DATEI_EAN.recCount());
            wait.setRange(0, System.Math.Max(DATEI_EAN.recCount(), 1), iWaitStep);
            wait.Value = wait.Minimum;
            wait.MeldText = "Suche doppelte EAN";

            // Positionierung
            DATEI_EAN.HISTop();
            while (DATEI_EAN.deleted())
                DATEI_EAN.HISSkip();

            // Suche der doppelten EAN, Sortierung nach Alter
            SortedList<string, List<string>> slDoppelteEANs = new SortedList<string, List<string>>();
            string strLastCODE = "";
            // slArtikel holds the current code's articles, each with its earliest AZDAT+AZZEIT.
            // tempArtikel holds every article seen in the whole scan with its earliest stamp and
            // is used later for logging and the age check. tempArtikel2 re-sorts one group by
            // stamp.
            SortedList<string, string> slArtikel = new SortedList<string, string>();
            SortedList<string, string> tempArtikel = new SortedList<string, string>();
            SortedList<string, string> tempArtikel2 = new SortedList<string, string>();
            while (!DATEI_EAN.eof())
            {
                GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);

                // A change of code closes the previous group: if it had two or more distinct
                // articles, they are stored oldest first under the old code, then a new group
                // starts with the current record.
                if (DATEI_EAN.GetTrim("CODE") != strLastCODE)
                {
                    if (slArtikel.Count() > 1)
                    { // wir haben eine Liste mit doppelten Artikeln 
                        int temp = 0;
                        tempArtikel2.Clear();
                        foreach (KeyValuePair<string,string> kvp in slArtikel)
                        {
                            // The key is the stamp plus a two-digit running number, so equal
                            // stamps do not collide and values come out ordered by age, ties in
                            // article-number order. Example: A stamped T2 and B stamped T1 with T1
                            // < T2 give keys T200 → A and T101 → B. The list then reads B, A, and
                            // B becomes the reference.
                            tempArtikel2.Add(kvp.Value + temp.ToString().PadLeft(2,'0'),kvp.Key);
                            temp++;
                        }
                        slDoppelteEANs.Add(strLastCODE, new List<string>(tempArtikel2.Values));
                    }
                    slArtikel = new SortedList<string, string>();
                    // The first record of a new code seeds the group; the else branch below only
                    // adds further articles or lowers an article's stamp.
                    slArtikel.Add(DATEI_EAN.GetStr("IARTNR"), DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"));
                    strLastCODE = DATEI_EAN.GetTrim("CODE");
                    if (!tempArtikel.ContainsKey(DATEI_EAN.GetStr("IARTNR")))
                        tempArtikel.Add(DATEI_EAN.GetStr("IARTNR"), DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"));
                    else if (String.Compare(DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"), tempArtikel[DATEI_EAN.GetStr("IARTNR")]) < 0)
                        tempArtikel[DATEI_EAN.GetStr("IARTNR")] = DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT");
                }
                else
                {
                    if (!slArtikel.ContainsKey(DATEI_EAN.GetStr("IARTNR")))
                        slArtikel.Add(DATEI_EAN.GetStr("IARTNR"), DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"));
                    else if (String.Compare(DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"), slArtikel[DATEI_EAN.GetStr("IARTNR")]) < 0)
                        slArtikel[DATEI_EAN.GetStr("IARTNR")] = DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT");

                    if (!tempArtikel.ContainsKey(DATEI_EAN.GetStr("IARTNR")))
                        tempArtikel.Add(DATEI_EAN.GetStr("IARTNR"), DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"));
                    else if (String.Compare(DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"), tempArtikel[DATEI_EAN.GetStr("IARTNR")]) < 0)
                        tempArtikel[DATEI_EAN.GetStr("IARTNR")] = DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT");
                }

                DATEI_EAN.HISSkip();
            }

            if (DATEI_EAN.GetTrim("CODE") != strLastCODE)
            {
                if (slArtikel.Count() > 1)
                { // wir haben eine Liste mit doppelten Artikeln 
                    int temp = 0;
                    tempArtikel2.Clear();
                    foreach (KeyValuePair<string, string> kvp in slArtikel)
                    {
                        tempArtikel2.Add(kvp.Value + temp.ToString().PadLeft(2, '0'), kvp.Key);
                        temp++;
                    }
                    slDoppelteEANs.Add(strLastCODE, new List<string>(tempArtikel2.Values));
                }
                slArtikel = new SortedList<string, string>();
                slArtikel.Add(DATEI_EAN.GetStr("IARTNR"), DATEI_EAN.GetStr("AZDAT") + DATEI_EAN.GetStr("AZZEIT"));
            }

            // Suche nach IArtNr zu den doppelten EANs
            DATEI_EAN.select("EAN_IART");
            SortedList<string, List<string>> slGTINs = new SortedList<string, List<string>>();
            foreach (KeyValuePair<string, List<string>> kvp in slDoppelteEANs)
            { // zuerst stellen wir eine einfache Liste mit den IArtNrs her
                foreach (string strTemp in kvp.Value)
                {
                    // Each article is collected once even when it appears under several duplicate
                    // codes; an article that cannot be found gets no entry.
                    if (!slGTINs.ContainsKey(strTemp) && DATEI_EAN.HISSeek(strTemp) == DBCode.__r4success)
                    {
                        slGTINs.Add(strTemp, new List<string>());

                        // Walks the consecutive records of the article and gathers its distinct
                        // trimmed codes.
                        while (DATEI_EAN.GetStr("IARTNR") == strTemp)
                        {
                            if (!slGTINs[strTemp].Contains(DATEI_EAN.GetTrim("CODE")))
                                slGTINs[strTemp].Add(DATEI_EAN.GetTrim("CODE"));
                            DATEI_EAN.HISSkip();
                        }
                    }
                }
            }

            iWaitCount = 0;
            iWaitStep = GlobaleFunktionen.getWaitStep(slDoppelteEANs.Count());
            wait.setRange(0, System.Math.Max(slDoppelteEANs.Count(), 1), iWaitStep);
            wait.Value = wait.Minimum;
            if (bNichtAlleEANVorhanden)
                wait.MeldText = "Prüfe doppelte EAN (Bestand, Verkauf)";
            else
                wait.MeldText = "Prüfe doppelte EAN (alle vorhanden, Bestand, Verkauf)";

            // Despite the names, slNachMerker collects articles kept out of the marker, each with
            // a reason in the error log. slNichtZumMerker collects the articles that pass every
            // test and are later inserted into the marker.
            List<string> slNachMerker = new List<string>();
            List<string> slNichtZumMerker = new List<string>(); // es kann vorkommen, dass wir zum zweiten durchlauf einer id toppen und diese eine id schon in den merker gestellt haben. Diese id's nehmen wir hierdurch aus der Prüfung raus.
            string strLogText = "";
            string strFehlerLogText = "";
            string strExcel = "";
            string strCODEAktuell = "";
            string strArtikelMitFehlendem = "";
            // Counts passing articles per first eight characters of their earliest stamp; these
            // counts form the mail body and the subject total.
            SortedList<string, int> dictLogTage = new SortedList<string, int>();
            bool bArtikelHatBestand = false;
            foreach (KeyValuePair<string, List<string>> kvp in slDoppelteEANs)
            {
                GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);

                // Index 0 is the oldest article of the code and serves as reference; for this code
                // it is neither tested nor added to any list.
                for (int i = 1; i < kvp.Value.Count(); i++)
                {
                    // strCODEAktuell holds the reference article number, not an EAN; every log
                    // line pairs it with the tested article.
                    strCODEAktuell = kvp.Value[0]; ;
                    string strArtikel = kvp.Value[i];
                    strArtikelMitFehlendem = "";
                    #region Prüfung auf vorhandres CODE in anderen IArtNrs
                    // Builds a comma-separated list of codes the tested article has but the
                    // reference lacks; e.g. tested codes {X, Y} against reference codes {X} yield
                    // "Y, ".
                    foreach (string strTemp in slGTINs[strArtikel])
                    {   // alle gefunden IArtNrs zum EAN
                        if (!slGTINs[strCODEAktuell].Contains(strTemp))
                            strArtikelMitFehlendem += strTemp + ", ";
                    }
                    // Without the flag, one missing code is enough to keep the article out of the
                    // marker.
                    if (strArtikelMitFehlendem != string.Empty && !bNichtAlleEANVorhanden)
                    {
                        if (!slNachMerker.Contains(strArtikel))
                        {
                            slNachMerker.Add(strArtikel);
                            strFehlerLogText += strCODEAktuell + ";" + strArtikel + ";" + tempArtikel[strCODEAktuell] + ";" + tempArtikel[strArtikel] + ";Fehlende GTINs: " + strArtikelMitFehlendem + "\r\n";
                        }
                    }
                    #endregion
                    // Any sales record under the article number keeps it out; each later test is
                    // skipped once the article is in slNachMerker.
                    if (!slNachMerker.Contains(strArtikel) && DATEI_VERKAUF.HISSeek(strArtikel) == DBCode.__r4success)
                    {
                        if (!slNachMerker.Contains(strArtikel))
                        {
                            slNachMerker.Add(strArtikel);
                            strFehlerLogText += strCODEAktuell + ";" + strArtikel + ";" + tempArtikel[strCODEAktuell] + ";" + tempArtikel[strArtikel] + ";Artikel hat Verkauf\r\n";
                        }
                    }
                    bArtikelHatBestand = false;
                    // Walks the article's ARTDAT records, ignores the one whose FILIALE equals the
                    // configured summary value, and checks BGR1 to BGR40 for a positive quantity.
                    if (!slNachMerker.Contains(strArtikel) && DATEI_ARTDAT.HISSeek(strArtikel) == DBCode.__r4success)
                    {   // wir sehen nach, ob wir diesen Artikel im Bestand noch aNage haben; nur die ERSTE iArtNr in kvp.value[0] wird nicht gesucht ... wird die auch nicht im Merker aufgenommen
                        while (DATEI_ARTDAT.GetStr("IARTNR") == strArtikel && !DATEI_ARTDAT.eof())
                        {
                            if (DATEI_ARTDAT.GetStr("FILIALE") == strSumIArtNrFIL)
                            {
                                DATEI_ARTDAT.HISSkip();
                                continue;
                            }
                            for (int j = 1; j <= 40; j++)
                            {
                                bArtikelHatBestand = DATEI_ARTDAT.GetInt("BGR" + j) > 0;
                                if (bArtikelHatBestand)
                                { // Bestand ist vorhanden ... in Merker?
                                    // With bMitBestand set, stock does not exclude the article;
                                    // the loops stop with bArtikelHatBestand true so the log line
                                    // can note it.
                                    if (bMitBestand || slNachMerker.Contains(strArtikel))
                                        break;
                                    else
                                    {
                                        slNachMerker.Add(strArtikel);
                                        strFehlerLogText += strCODEAktuell + ";" + strArtikel + ";" + tempArtikel[strCODEAktuell] + ";" + tempArtikel[strArtikel] + ";Artikel hat Bestand\r\n";
                                        break;
                                    }
                                }
                            }
                            // Stops at the first record with stock; otherwise bArtikelHatBestand
                            // ends false after the last record.
                            if (bArtikelHatBestand)
                                break;

                            DATEI_ARTDAT.HISSkip();
                        }
                    }
                    // An article whose earliest stamp sorts before the configured cut-off is kept
                    // out as too old; an empty cut-off disables this test.
                    if (strAZDatumZeitAb != string.Empty && string.Compare(tempArtikel[strArtikel], strAZDatumZeitAb) < 0 && !slNachMerker.Contains(strArtikel))
                    {
                        slNachMerker.Add(strArtikel);
                        strFehlerLogText += strCODEAktuell + ";" + strArtikel + ";" + tempArtikel[strCODEAktuell] + ";" + tempArtikel[strArtikel] + ";Artikel ist zu alt\r\n";
                    }
                    // A passing article is added and logged once even if it appears under several
                    // codes.
                    if (!slNachMerker.Contains(strArtikel) && !slNichtZumMerker.Contains(strArtikel))
                    {
                        slNichtZumMerker.Add(strArtikel);
                        strLogText += strCODEAktuell + ";" + strArtikel + ";" + tempArtikel[strCODEAktuell] + ";" + tempArtikel[strArtikel] + ";";
                        // Substring(0, 8) requires the stored stamp to be at least eight
                        // characters long.
                        string temp = tempArtikel[strArtikel].Substring(0, 8);
                        if (dictLogTage.ContainsKey(temp))
                        {
                            dictLogTage[temp] += 1;
                        }
                        else
                        {
                            dictLogTage.Add(temp, 1);
                        }

                        // The log note depends on the flags: stock is noted only when bMitBestand
                        // let it through, and missing codes only when bNichtAlleEANVorhanden did.
                        if (bMitBestand && bArtikelHatBestand)
                        {
                            strLogText += "Artikel hat Bestand";
                            if (bNichtAlleEANVorhanden && strArtikelMitFehlendem != string.Empty)
                                strLogText += " / ";
                        }
                        if (bNichtAlleEANVorhanden && strArtikelMitFehlendem != string.Empty)
                        {
                            strLogText += "Fehlende GTINs: " + strArtikelMitFehlendem;
                        }
                        strLogText += "\r\n";
                        // Each export line gives the article number and, if ARTIKEL has it,
                        // ARTIKEL_NR formatted by ArtikelMitMaske; otherwise the line ends after
                        // the semicolon.
                        strExcel += strArtikel + ";";
                        if (DATEI_ARTIKEL.HISSeek(strArtikel) == DBCode.__r4success)
                            strExcel += AI_Einstellungen.ArtikelMitMaske(DATEI_ARTIKEL.GetTrim("ARTIKEL_NR"));
                        strExcel += "\r\n";
                    }
                }
            }
            // The marker is created only when at least one article passed. Its name carries a
            // stamp to the minute and its text one to the second. If insertObj returns zero or
            // less, nothing is inserted.
            if (slNichtZumMerker.Count() > 0)
            {   // jetzt aus der Artikelliste einen Merker aufbauen
                string strMerker = "EANDOPLOE ";
                string strMerkerText = "EAN doppelte zum Löschen ";
                strMerker += DateTime.Now.ToString("yyMMddHHmm");
                strMerkerText += DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

                iWaitCount = 0;
                iWaitStep = GlobaleFunktionen.getWaitStep(slNichtZumMerker.Count());
                wait.setRange(0, System.Math.Max(slNichtZumMerker.Count(), 1), iWaitStep);
                wait.Value = wait.Minimum;
                wait.MeldText = "Übertrage Artikel in Merker " + strMerker;

                int iMerkerNr = AI_Merker.insertObj(strMerker, false);
                if (iMerkerNr > 0)
                {
                    using (AI_Merker MERKER = new AI_Merker(iMerkerNr))
                    {
                        MERKER.setText(strMerkerText);
                        foreach (string strTemp in slNichtZumMerker)
                        {
                            GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);
                            MERKER.insertArtikel(strTemp);
                        }
                    }
                }
            }

            // Output goes to a Debug folder with a HISMaintenance subfolder below GetSCHUH(), each
            // created if missing.
            string filepath = DBCode.GetSCHUH() + "Debug";
            if (!Directory.Exists(filepath))
            {
                Directory.CreateDirectory(filepath);
            }
            filepath = filepath + "\\HISMaintenance";
            if (!Directory.Exists(filepath))
            {
                Directory.CreateDirectory(filepath);
            }
            filepath = filepath + "\\";

            // Three files are written, each with a header and the collected text: the marker log,
            // the article/number export and the error log. Each name carries a stamp to the
            // second, and each is opened in append mode.
            using (StreamWriter file = new StreamWriter(filepath + "\\HISMaintenance_GTIN_Merker_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".txt", true))
            {
                file.WriteLine("IArtNr1; IArtNr2; DatumZeit1; DatumZeit2; Hinweis IArtNr2");
                file.Write(strLogText);
                file.Close();
            }

            using (StreamWriter file = new StreamWriter(filepath + "\\HISMaintenance_GTIN_Cyvimex_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".txt", true))
            {
                file.WriteLine("IArtNr; ArtikelNr");
                file.Write(strExcel);
                file.Close();
            }

            using (StreamWriter file = new StreamWriter(filepath + "\\HISMaintenance_GTIN_Fehler_" + DateTime.Now.ToString("yyyyMMdd_HHmmss") + ".txt", true))
            {
                file.WriteLine("IArtNr1; IArtNr2; Fehler IArtNr2");
                file.Write(strFehlerLogText);
                file.Close();
            }

            // The files are closed before the mail step, which only needs ini settings and the day
            // counts.
            if (DATEI_EAN.isValid()) DATEI_EAN.close();
            DATEI_EAN.Dispose(); DATEI_EAN = null;
            if (DATEI_ARTDAT.isValid()) DATEI_ARTDAT.close();
            DATEI_ARTDAT.Dispose(); DATEI_ARTDAT = null;
            if (DATEI_VERKAUF.isValid()) DATEI_VERKAUF.close();
            DATEI_VERKAUF.Dispose(); DATEI_VERKAUF = null;
            if (DATEI_ARTIKEL.isValid()) DATEI_ARTIKEL.close();
            DATEI_ARTIKEL.Dispose(); DATEI_ARTIKEL = null;

            // Mail is sent only when EAN_CODE_Doppelt_EMailSenden is 1; the port defaults to 25
            // and SSL to off.
            if (MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailSenden", 0, strDateiIniSettings) == 1)
            {
                string strEmpfaenger = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailEmpfaenger", "", strDateiIniSettings);
                string strEmpfaengerKopie = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailKopie", "", strDateiIniSettings);
                string strAbsenderAdresse = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailAbsender", "", strDateiIniSettings);
                string strSMTPServer = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailSMTPServer", "", strDateiIniSettings);
                string strAnmeldename = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailAnmeldename", "", strDateiIniSettings);
                string strPasswort = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailPasswort", "", strDateiIniSettings);
                int iSMTPPort = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailSMTPPort", 25, strDateiIniSettings);
                bool bSMTPSSL = MiroRoNET.GetIni("Cyvimex", "EAN_CODE_Doppelt_EMailSMTPSSL", 0, strDateiIniSettings) == 1 ? true : false;

                // Recipient and copy lists are split on commas with empty entries dropped; spaces
                // around addresses are not trimmed.
                List<string> strEmpfaenger_List = new List<string>(strEmpfaenger.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
                List<string> strEmpfaengerKopie_List = new List<string>(strEmpfaengerKopie.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
                List<string> strAttachmentFiles_List = null;
                List<string> strBccAdresse_List = null;
                string strBetreff="";
                string strMailText="";
                int iTotal=0;
                // The body is built by prepending, so ascending keys come out in reverse; e.g.
                // keys A:2 and B:3 give "B: 3" above "A: 2" and a subject total of 5.
                foreach (KeyValuePair<string,int> kvp in dictLogTage)
                {
                    iTotal += kvp.Value;
                    strMailText = String.Format("{0}: {1}\r\n{2}", kvp.Key, kvp.Value, strMailText);
                }
                strBetreff = String.Format( "Cyvimex: Prüfung doppelte EAN: Anzahl Artikel: {0}",iTotal);

                // An exception while sending is caught, so the method still returns 1 after
                // writing its files.
                try
                {
                    HISMail.SendEmail(strEmpfaenger_List, strAbsenderAdresse, strBetreff, strMailText, strAnmeldename, strPasswort, strSMTPServer, iSMTPPort, strBccAdresse_List, bSMTPSSL, strEmpfaengerKopie_List, strAttachmentFiles_List, false);
                }
                catch (Exception)
                {
                }
            }

            return iReturn;
        } // cyvimex_EAN_CODE_Doppelt


        /// <summary>
        /// Kundendatei in Auslagerungsdatei übertragen
        /// </summary>
        public static int cyvimex_KundenAuslagern(ref AI_WaitForm wait, string strDateiAuslagerung, string strAendDatBis)
        {
            // Moves KUNDEN records whose AENDDAT is not later than strAendDatBis into
            // strDateiAuslagerung; both files are opened exclusively. Returns -1 if either file
            // fails to open, else the number of records copied.
            int iReturn = 0;
            DBDatei DATEI_BEW = new DBDatei();
            DBDatei DATEI_AUS = new DBDatei();
            if (DATEI_BEW.OpenDatei("KUNDEN", DBDatei.EXCLUSIVE, false) != DBCode.__r4success ||
                DATEI_AUS.OpenDatei(strDateiAuslagerung, DBDatei.EXCLUSIVE, false) != DBCode.__r4success)
            {
                DBCode.Write_Prot("Eine der benötigten Dateien konnte nicht geöffnet werden!");
                if (DATEI_BEW.isValid()) DATEI_BEW.close();
                DATEI_BEW.Dispose(); DATEI_BEW = null;
                if (DATEI_AUS.isValid()) DATEI_AUS.close();
                DATEI_AUS.Dispose(); DATEI_AUS = null;
                return -1;
            }

            // Field info of KUNDEN is read once and reused for every field-by-field copy.
            FIELD4INFONet[] fieldinfoList = Misc.TaldeVik_getFieldInfoArray(ref DATEI_BEW);

            //
            int iWaitStep = 1;
            int iWaitCount = 0;
            iWaitStep = GlobaleFunktionen.getWaitStep(DATEI_BEW.recCount());
            wait.setRange(0, System.Math.Max(DATEI_BEW.recCount(), 1), iWaitStep);
            wait.Value = wait.Minimum;
            wait.MeldText = "";
            DATEI_BEW.SetAutoAZ(false);
            DATEI_AUS.SetAutoAZ(false);

            // Positionierung
            DATEI_BEW.top();

            // Datensätze übertragen
            while (!DATEI_BEW.eof())
            {
                GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);

                // The comparison is on strings, so strAendDatBis must use the same format as
                // AENDDAT; a record stamped equal to the cut-off is included. Deleted records are
                // tested inside the loop and skipped.
                if (!DATEI_BEW.deleted() && string.Compare(DATEI_BEW.GetStr("AENDDAT"), strAendDatBis) <= 0)
                {
                    // The count rises before the copy and regardless of the lock, so a record that
                    // fails to lock is copied but stays in KUNDEN.
                    iReturn++;
                    Misc.TaldeVik_insertRecord_copyByField(ref DATEI_BEW, ref DATEI_AUS, fieldinfoList);
                    if (DATEI_BEW.HISLock())
                    {
                        DATEI_BEW.deleteRec();
                        DATEI_BEW.unlock();
                    }
                }

                DATEI_BEW.skip();
            }

            if (DATEI_BEW.isValid()) DATEI_BEW.close();
            DATEI_BEW.Dispose(); DATEI_BEW = null;
            if (DATEI_AUS.isValid()) DATEI_AUS.close();
            DATEI_AUS.Dispose(); DATEI_AUS = null;

            return iReturn;
        } // cyvimex_KundenAuslagern


        /// <summary>
        /// listDateien: Liste mit Dateien, die durguehen werden sollen ... wir löschen Sätze in allen übergebenen Dateien, deren Firma in listFirmen steht. Wir unterstützen keine Indizes, jede Datei muss als Datei (ohne Index,Feldinfo) geöffnet werden können.
        /// </summary>
        public static int cyvimex_FirmaAusDateiLoeschen(List<string> listDateien, List<string> listFirmen, ref AI_WaitForm wait)
        {
            // Processes the files in list order and stops with -1 at the first file that cannot be
            // opened; files handled before it keep their deletions and have been packed. Otherwise
            // returns 1.
            int iReturn = 1;
            string strFeldname_Firma = "";

            for (int i = 0; i < listDateien.Count; i++)
            {
                string strDateiname = listDateien[i];
                // Everything from the first dot on is cut off and the name is upper-cased, e.g.
                // "kunden.dbf" becomes "KUNDEN".
                if (strDateiname.Contains("."))
                    strDateiname = strDateiname.Substring(0, strDateiname.IndexOf("."));
                strDateiname = strDateiname.ToUpper();
                // Each file is searched in a field named FIRMA.
                strFeldname_Firma = "FIRMA";


                DBDatei DATEI = new DBDatei(strDateiname, DBDatei.EXCLUSIVE);
                if ((!DATEI.isValid()) || (DATEI.select() != DBCode.__r4success))
                {
                    DBCode.Write_Prot(strDateiname + " konnte nicht geöffnet werden!");
                    if (DATEI.isValid()) DATEI.close();
                    DATEI.Dispose(); DATEI = null;
                    return -1;
                }

                wait.MeldText = "Schritt " + (i + 1) + "/" + listDateien.Count + ": " + strDateiname;

                // The overload only marks records; pack then removes the marked records from the
                // file, which is held exclusively for both steps.
                cyvimex_FirmaAusDateiLoeschen(DATEI, strFeldname_Firma, listFirmen, ref wait);
                DATEI.pack(); // pack löscht ;-) Datensätze
                if (DATEI.isValid()) DATEI.close();
                DATEI.Dispose(); DATEI = null;
            }

            return iReturn;
        } // cyvimex_FirmaAusDateiLoeschen

        private static int cyvimex_FirmaAusDateiLoeschen(DBDatei DATEI, string strFeldname_Firma, List<string> listFirmen, ref AI_WaitForm wait)
        {   // DATEI ist bereits geöffnet; NICHT schließen (im Aufrufer erledigen)
            // Marks for deletion each record whose untrimmed firm value is non-blank and listed in
            // listFirmen; records that cannot be locked are left. Always returns 1; the caller
            // packs and closes the file.
            int iReturn = 1;
            string strFirma;

            int iWaitStep = 1;
            int iWaitCount = 0;
            iWaitStep = GlobaleFunktionen.getWaitStep(DATEI.recCount());
            wait.setRange(0, DATEI.recCount(), iWaitStep);
            wait.Value = wait.Minimum;

            DATEI.HISTop();
            while (DATEI.deleted())
                DATEI.HISSkip();

            while (!DATEI.eof())
            {
                GlobaleFunktionen.WaitStepIt(ref wait, iWaitStep, ref iWaitCount);

                strFirma = DATEI.GetStr(strFeldname_Firma);
                if (strFirma.Trim() != string.Empty && listFirmen.Contains(strFirma))
                {
                    if (DATEI.HISLock())
                    {
                        DATEI.LoeschSatz();
                        DATEI.unlock();
                    }
                }

                DATEI.HISSkip();
            }

            return iReturn;
        } // cyvimex_FirmaAusDateiLoeschen


        /// <summary>
        /// Beispiel-Datei entsprechend der Mapping-Datei bereinigen. Alle nicht vorhandenen Einträge durch Beispieldaten ersetzen oder löschen dürfte einfacher sein.
        /// Die entsprechenden Daten müssen nicht zu den sonstigen Daten passen (keine Prüfung auf vorhandene Farben oder Matenial!)
        /// </summary>
        public static int cyvimex_DummyMapping_OR_XXXX(List<string> listFirmen, string strDatei)
        {
            // Fills blank number fields in OR_FARB, OR_LIEF, OR_MAT, OR_SAIS or OR_WGRP records of
            // the given firms with a randomly drawn master-data number. Any other file name
            // returns 0 without opening a file; otherwise the result is the number of records
            // filled.
            int iReturn = 0;
            string strFeldname = "";
            string strNr = "";
            strDatei = strDatei.ToUpper();

            AI_Farbe[] arrFA = null;
            AI_Lieferant[] arrL = null;
            AI_Material[] arrMAT = null;
            AI_Saison[] arrSA = null;
            AI_Warengruppe[] arrWG = null;
            int iAnzahlElemente = 0;
            // The file name selects both the field to fill and the master list to draw from; only
            // the array for that case is loaded.
            switch (strDatei)
            {
                case "OR_FARB":
                    strFeldname = "FARBNR";
                    arrFA = AI_Farbe.getObjList();
                    iAnzahlElemente = arrFA.Length;
                    break;
                case "OR_LIEF":
                    strFeldname = "LIEFNR";
                    arrL = AI_Lieferant.getObjList();
                    iAnzahlElemente = arrL.Length;
                    break;
                case "OR_MAT":
                    strFeldname = "MATNR";
                    arrMAT = AI_Material.getObjList();
                    iAnzahlElemente = arrMAT.Length;
                    break;
                case "OR_SAIS":
                    strFeldname = "SAISNR";
                    arrSA = AI_Saison.getObjList();
                    iAnzahlElemente = arrSA.Length;
                    break;
                case "OR_WGRP":
                    strFeldname = "WGRPNR";
                    arrWG = AI_Warengruppe.getObjList();
                    iAnzahlElemente = arrWG.Length;
                    break;
                default:
                    break;
            }

            if (strFeldname == string.Empty) return 0;

            // The file is selected on a tag of the same name and walked per firm from the HISSeek
            // position while FIRMA matches, relying on that tag keeping a firm's records together.
            using (DBDatei ORA = new DBDatei(strDatei))
            {
                if (ORA.isValid() && ORA.select(strDatei) == DBCode.__r4success)
                {
                    Random _rand = new Random();
                    int iElement;
                    foreach (string strFirma in listFirmen)
                    {
                        // The seek result is not checked; the while condition ends the walk at
                        // once if the record reached belongs to another firm.
                        ORA.HISSeek(strFirma);
                        while (ORA.GetStr("FIRMA") == strFirma && !ORA.eof())
                        {
                            // Only blank fields are filled; records that already hold a value or
                            // cannot be locked are passed over.
                            if (ORA.GetTrim(strFeldname) == string.Empty && ORA.HISLock())
                            {
                                // Next(0, n) returns 0 to n-1, so every list element can be drawn;
                                // unsuitable ones are redrawn by the loops below.
                                iElement = Convert.ToInt32(_rand.Next(0, iAnzahlElemente));
                                switch (strDatei)
                                {
                                    case "OR_FARB":
                                        while (arrFA[iElement].getText().Trim() == string.Empty)
                                            iElement = Convert.ToInt32(_rand.Next(0, iAnzahlElemente));
                                        strNr = arrFA[iElement].getNr().ToString();
                                        break;
                                    case "OR_LIEF":
                                        while (arrL[iElement].getILN().Trim() == string.Empty)
                                            iElement = Convert.ToInt32(_rand.Next(0, iAnzahlElemente));
                                        strNr = arrL[iElement].getNummer();
                                        break;
                                    case "OR_MAT":
                                        while (arrMAT[iElement].getText().Trim() == string.Empty)
                                            iElement = Convert.ToInt32(_rand.Next(0, iAnzahlElemente));
                                        strNr = arrMAT[iElement].getNr().ToString();
                                        break;
                                    case "OR_SAIS":
                                        while (arrSA[iElement].getText().Trim() == string.Empty || arrSA[iElement].getNr() == 1) // leere Saison oder die "Basis-Saison"
                                            iElement = Convert.ToInt32(_rand.Next(0, iAnzahlElemente));
                                        strNr = arrSA[iElement].getNr().ToString();
                                        break;
                                    case "OR_WGRP":
                                        // A product group needs a trimmed number of at least four
                                        // characters and a text other than FREI in any case; e.g.
                                        // number "12" is redrawn.
                                        while (arrWG[iElement].getNummer().Trim().Length < 4 || arrWG[iElement].getText().Trim().ToUpper() == "FREI")
                                            iElement = Convert.ToInt32(_rand.Next(0, iAnzahlElemente));
                                        strNr = arrWG[iElement].getNummer();
                                        break;
                                    default:
                                        strNr = "";
                                        break;
                                }
                                // The number is stored as text; for colour, material and season it
                                // is getNr converted with ToString.
                                ORA.Put(strFeldname, strNr);
                                ORA.unlock();
                                iReturn++;
                            }
                            ORA.HISSkip();
                        }
                    }
                }
                if (ORA.isValid()) ORA.close();
            }

            return iReturn;
        } // cyvimex_DummyMapping_OR_XXXX

        /// <summary>
        /// Datei reindizieren
        /// </summary>
        private static void reindexDatei(string strDatei, bool bExclusive)
        {
            // Exclusive opening calls Reindex and shared opening calls reindex; the third
            // constructor argument is true only for shared opening. Nothing happens when the file
            // cannot be opened.
            using (DBDatei DATEI = new DBDatei(strDatei, bExclusive?DBDatei.EXCLUSIVE:DBDatei.SHARED,!bExclusive))
            {
                if (DATEI.isValid())
                {
                    if (bExclusive)
                        DATEI.Reindex();
                    else
                        DATEI.reindex();
                    DATEI.close();
                }
            }

        }
    } // class Sonderprogramme
} // namespace HISMaintenance
