/*
 * Batch maintenance routines over the .dbf tables opened through DBDatei, each started from the UI
 * with a wait form for progress and a closing message box. One routine derives each article's type
 * from its supplier and product group. Another copies colour, material and product-group codes
 * into shop article records through link tables. A third swaps one currency code for another
 * across every .dbf file in the data folder. The last two export 13-character GTINs to CSV,
 * optionally with per-size stock and price, and delete GTINs whose size lies outside the article's
 * size range after backing up EAN_CODE.DBF; the methods share no state and each opens and closes
 * its own tables.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using TaldeVik;
using MiroRo;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using HISForm.Tools;

namespace HISMaintenance
{
    public static partial class Sonderprogramme
    {
        /// <summary>
        /// Walks every ARTIKEL record in IARTNR index order and sets its ART field to the article
        /// type that AI_Warengruppe.getWGRPArtiArt gives for its product group and supplier,
        /// calling that lookup once per distinct supplier/group pair. Returns -1 if ARTIKEL or
        /// ARTI_ART cannot be opened or the IARTNR index cannot be selected, otherwise 0; the
        /// closing message box appears in both cases. Records whose lock fails keep their old ART
        /// value.
        /// </summary>
        public static int setzeArtikelart()
        {
            int nRet = 0;
            int nAnzMod = 0;
            string strLief;
            string strWGrp;
            int nArtiArt;
            // Cache keyed by supplier, then product group, holding the resolved article type, or 0
            // when the lookup gave no usable type; repeated pairs skip the lookup call.
            SortedList<string, SortedList<string, int>> cmLief2WGrp2Arti = new SortedList<string, SortedList<string, int>>();
            // Upper bound for a valid article type; lookup results outside 1 to this value are
            // treated as no type.
            int nAnzArtiArtMax = AI_Einstellungen.AnzArtikelArten;
            int nAnz, nSchritt, nSatz;

            // The wait form is shown before the tables open and closed after them, so it stays up
            // for the whole scan, the failure path included.
            AI_WaitForm frmWait = new AI_WaitForm();
            frmWait.NoEscape = true;
            frmWait.Text = string.Format("Artikelart setzen");
            frmWait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            frmWait.m_LbText.Text = "";
            frmWait.Show();
            frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
            frmWait.Refresh();

            using (DBDatei datArtikel = new DBDatei("ARTIKEL"))
            using (DBDatei datArtiArt = new DBDatei("ARTI_ART"))
            {
                // Both tables must open and ARTIKEL must switch to its IARTNR index; otherwise no
                // record is touched and the method returns -1.
                if (datArtikel.isValid() && datArtikel.select("IARTNR") == DBCode.__r4success && datArtiArt.isValid())
                {
                    // für Progressbar-Schrittweite
                    nAnz = datArtikel.recCount();
                    // The bar is updated only every nSchritt records. With 12000 records, 12000 /
                    // 5000 = 2, times 10 gives a step of 20; under 5000 records the integer
                    // division yields 0 and Math.Max raises it to 1. Tables with fewer than 1000
                    // records update on every record through the test below.
                    nSchritt = Math.Max(1, (nAnz / 5000) * 10);
                    nSatz = 0;
                    frmWait.setRange(nSatz, nAnz, 1);
                    frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;

                    datArtikel.top();
                    // top() may stop on a deleted record, so that one is passed over before the
                    // loop; inside the loop HISSkip does the advancing.
                    if (datArtikel.deleted()) datArtikel.HISSkip();
                    while (!datArtikel.eof())
                    {
                        nSatz++;
                        // The first record always updates the bar, so it leaves the minimum at
                        // once.
                        if (nSatz == 1 || nAnz < 1000 || nSatz % nSchritt == 0)
                        {
                            frmWait.m_ProgressBar.Value = nSatz;
                        }

                        strLief = datArtikel.GetStr("LIEFERANT");
                        strWGrp = datArtikel.GetStr("WARGRP");

                        // Only the first record of each supplier/group pair reaches the lookup.
                        // The pair is entered with 0 first, so a lookup result outside the valid
                        // range still marks the pair as resolved and is not asked again.
                        if (!cmLief2WGrp2Arti.ContainsKey(strLief) || !cmLief2WGrp2Arti[strLief].ContainsKey(strWGrp))
                        {
                            if (!cmLief2WGrp2Arti.ContainsKey(strLief))
                                cmLief2WGrp2Arti.Add(strLief, new SortedList<string, int>());
                            if (!cmLief2WGrp2Arti[strLief].ContainsKey(strWGrp))
                                cmLief2WGrp2Arti[strLief].Add(strWGrp, 0);

                            nArtiArt = AI_Warengruppe.getWGRPArtiArt(strWGrp, strLief);
                            // Example: with 5 article types configured, a lookup result of 3 is
                            // cached, while 0, -1 or 7 leave the cached 0.
                            if (nArtiArt > 0 && nArtiArt <= nAnzArtiArtMax)
                                cmLief2WGrp2Arti[strLief][strWGrp] = nArtiArt;
                        }

                        nArtiArt = cmLief2WGrp2Arti[strLief][strWGrp];
                        // A cached 0 means no type is known, so ART is left as it is; an equal
                        // value is skipped to avoid a needless lock and write.
                        if (nArtiArt > 0 && nArtiArt != datArtikel.GetInt("ART"))
                        {
                            // The field is written only while the record lock is held; if the lock
                            // cannot be taken the record stays unchanged and the scan moves on.
                            if (datArtikel.HISLock())
                            {
                                datArtikel.Put("ART", nArtiArt);
                                datArtikel.unlock();
                                nAnzMod++;
                            }
                        }

                        datArtikel.HISSkip();
                    }
                }
                else
                {
                    nRet = -1;
                    System.Windows.Forms.MessageBox.Show("Mindestens eine der benötigten Datenbanken (ARTIKEL, ARTI_ART) konnte nicht geöffnet werden. Funktion wird abgebrochen!");
                }

                // Closing is guarded by isValid, since a table that failed to open has nothing to
                // close; the using blocks then dispose both objects.
                if (datArtikel.isValid()) datArtikel.close();
                if (datArtiArt.isValid()) datArtiArt.close();
            }

            frmWait.Close();
            frmWait.Dispose();

            System.Windows.Forms.MessageBox.Show("Funktion \"Artikelarten setzen\" beendet!");

            return nRet;
        }

        /// <summary>
        /// For shop article records (ISHOPART) whose ISHOPNR is in listShopNr, writes the shop-side
        /// codes for colour, material and product group that correspond to the linked ARTIKEL
        /// record's own values; each flag enables one of the three. The lookups are built first
        /// from link tables mapping internal numbers to shop numbers, then one pass over ISHOPART
        /// compares and writes. Returns -1 if ARTIKEL or ISHOPART cannot be opened with their
        /// indexes, otherwise 0. listShopNr entries must match the untrimmed ISHOPNR field text,
        /// because Contains compares it as read.
        /// </summary>
        public static int setzeStammdatenISHOPART(List<string> listShopNr, bool bFarbe, bool bMaterial, bool bWarengruppe)
        {
            int nRet = 0;
            int nAnzMod = 0;
            // Each lookup stays null while its flag is off; every later use sits behind the same
            // flag.
            SortedList<int, string> cmLookUpFarben = null;
            SortedList<int, string> cmLookUpMaterial = null;
            SortedList<string, string> cmLookUpWGRP = null;
            int nAnzArtiArtMax = AI_Einstellungen.AnzArtikelArten;
            int nAnz, nSchritt, nSatz;

            if (bFarbe)
            {
                cmLookUpFarben = new SortedList<int, string>();
                using (DBDatei datISFB = new DBDatei("ISHOPFAB"))
                using (DBDatei datISF2H = new DBDatei("ISHOPF2H"))
                {
                    // If either the shop colour table or its link table fails to open, the lookup
                    // stays empty and no colour changes, while the other lookups and the main pass
                    // still run.
                    if (datISFB.isValid() && datISFB.select("ISHOPFAB") == DBCode.__r4success && datISF2H.isValid() && datISF2H.select("ISHOPF2H") == DBCode.__r4success)
                    {
                        datISF2H.HISTop();
                        while (!datISF2H.eof())
                        {
                            string strISHNr = datISF2H.GetStr("NUMMER");
                            // A link row is taken when its shop number exists in ISHOPFAB, or,
                            // sparing the seek, when a non-blank shop number was already accepted
                            // from an earlier row.
                            if ((strISHNr.Trim() != string.Empty && cmLookUpFarben.ContainsValue(strISHNr)) || datISFB.HISSeek(strISHNr) == DBCode.__r4success)
                            {
                                try
                                {
                                    // Add throws on a second row for the same internal colour
                                    // number or on a HISNUMMER that is not an integer; the empty
                                    // catch drops such rows, so the first valid mapping per number
                                    // wins. Example: rows 12 to A and then 12 to B keep A.
                                    cmLookUpFarben.Add(int.Parse(datISF2H.GetStr("HISNUMMER")), strISHNr);
                                }
                                catch
                                { }
                            }
                            datISF2H.HISSkip();
                        }
                    }

                    if (datISFB.isValid()) datISFB.close();
                    if (datISF2H.isValid()) datISF2H.close();
                }
            }

            if (bMaterial)
            {
                cmLookUpMaterial = new SortedList<int, string>();
                using (DBDatei datISMat = new DBDatei("ISHOPMAT"))
                using (DBDatei datISM2H = new DBDatei("ISHOPM2H"))
                {
                    if (datISMat.isValid() && datISMat.select("ISHOPMAT") == DBCode.__r4success && datISM2H.isValid() && datISM2H.select("ISHOPM2H") == DBCode.__r4success)
                    {
                        datISM2H.HISTop();
                        while (!datISM2H.eof())
                        {
                            string strISHNr = datISM2H.GetStr("NUMMER");
                            // Same acceptance rule as the colour lookup, checked against ISHOPMAT
                            // and keyed by the integer internal material number.
                            if ((strISHNr.Trim() != string.Empty && cmLookUpMaterial.ContainsValue(strISHNr)) || datISMat.HISSeek(strISHNr) == DBCode.__r4success)
                            {
                                try
                                {
                                    cmLookUpMaterial.Add(int.Parse(datISM2H.GetStr("HISNUMMER")), strISHNr);
                                }
                                catch
                                { }
                            }
                            datISM2H.HISSkip();
                        }
                    }

                    if (datISMat.isValid()) datISMat.close();
                    if (datISM2H.isValid()) datISM2H.close();
                }
            }

            if (bWarengruppe)
            {
                cmLookUpWGRP = new SortedList<string, string>();
                using (DBDatei datISWGRP = new DBDatei("ISHOPWRP"))
                using (DBDatei datISW2H = new DBDatei("ISHOPW2H"))
                {
                    if (datISWGRP.isValid() && datISWGRP.select("ISHOPWRP") == DBCode.__r4success && datISW2H.isValid() && datISW2H.select("ISHOPW2H") == DBCode.__r4success)
                    {
                        datISW2H.HISTop();
                        while (!datISW2H.eof())
                        {
                            string strISHNr = datISW2H.GetStr("NUMMER");
                            if ((strISHNr.Trim() != string.Empty && cmLookUpWGRP.ContainsValue(strISHNr)) || datISWGRP.HISSeek(strISHNr) == DBCode.__r4success)
                            {
                                try
                                {
                                    // Product groups are keyed by the trimmed HISNUMMER text
                                    // instead of a number, so no parse can fail; only a duplicate
                                    // key is dropped by the catch.
                                    cmLookUpWGRP.Add(datISW2H.GetTrim("HISNUMMER"), strISHNr);
                                }
                                catch
                                { }
                            }
                            datISW2H.HISSkip();
                        }
                    }

                    if (datISWGRP.isValid()) datISWGRP.close();
                    if (datISW2H.isValid()) datISW2H.close();
                }
            }

            AI_WaitForm frmWait = new AI_WaitForm();
            frmWait.NoEscape = true;
            frmWait.Text = string.Format("Artikelart setzen");
            frmWait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            frmWait.m_LbText.Text = "";
            frmWait.Show();
            frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
            frmWait.Refresh();

            using (DBDatei datArtikel = new DBDatei("ARTIKEL"))
            using (DBDatei datISArt = new DBDatei("ISHOPART"))
            {
                // Both tables must open with their named indexes; the HISSeek on ARTIKEL below
                // relies on the IARTNR index.
                if (datArtikel.isValid() && datArtikel.select("IARTNR") == DBCode.__r4success && datISArt.isValid() && datISArt.select("ISHOPART") == DBCode.__r4success)
                {
                    // für Progressbar-Schrittweite
                    nAnz = datISArt.recCount();
                    nSchritt = Math.Max(1, (nAnz / 5000) * 10);
                    nSatz = 0;
                    frmWait.setRange(nSatz, nAnz, 1);
                    frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;

                    int nFarbe, nMaterial;
                    string strWGRP;
                    datISArt.HISTop();
                    while (!datISArt.eof())
                    {
                        nSatz++;
                        if (nSatz == 1 || nAnz < 1000 || nSatz % nSchritt == 0)
                        {
                            frmWait.m_ProgressBar.Value = nSatz;
                        }

                        // Records of other shops, or whose IARTNR has no ARTIKEL record, are
                        // passed over unchanged.
                        if (listShopNr.Contains(datISArt.GetStr("ISHOPNR")) && datArtikel.HISSeek(datISArt.GetStr("IARTNR")) == DBCode.__r4success)
                        {
                            // bSave holds the result of this record's lock. It is tried at the
                            // first field that differs, and later differing fields try again only
                            // while it has not succeeded.
                            bool bSave = false;
                            if (bFarbe)
                            {
                                nFarbe = datArtikel.GetInt("FARBE");
                                // An internal colour without a lookup entry leaves the shop colour
                                // untouched; a lookup value equal to the current field is skipped,
                                // so unchanged records are neither locked nor counted.
                                if (cmLookUpFarben.ContainsKey(nFarbe) && cmLookUpFarben[nFarbe] != datISArt.GetStr("FARBE"))
                                {
                                    if (!bSave)
                                        bSave = datISArt.HISLock();
                                    datISArt.Put("FARBE", cmLookUpFarben[nFarbe]);
                                }
                            }
                            if (bMaterial)
                            {
                                nMaterial = datArtikel.GetInt("MATERIAL");
                                if (cmLookUpMaterial.ContainsKey(nMaterial) && cmLookUpMaterial[nMaterial] != datISArt.GetStr("MATERIAL"))
                                {
                                    if (!bSave)
                                        bSave = datISArt.HISLock();
                                    datISArt.Put("MATERIAL", cmLookUpMaterial[nMaterial]);
                                }
                            }
                            if (bWarengruppe)
                            {
                                strWGRP = datArtikel.GetTrim("WARGRP");
                                // The article's product group is trimmed to match the trimmed
                                // lookup keys; the stored shop value is compared untrimmed, as the
                                // lookup values were read.
                                if (cmLookUpWGRP.ContainsKey(strWGRP) && cmLookUpWGRP[strWGRP] != datISArt.GetStr("WARGRP"))
                                {
                                    if (!bSave)
                                        bSave = datISArt.HISLock();
                                    datISArt.Put("WARGRP", cmLookUpWGRP[strWGRP]);
                                }
                            }

                            // Unlock and count only when a lock was obtained for this record.
                            if (bSave)
                            {
                                nAnzMod++;
                                datISArt.unlock();
                            }
                        }

                        datISArt.HISSkip();
                    }
                }
                else
                {
                    nRet = -1;
                    System.Windows.Forms.MessageBox.Show("Mindestens eine der benötigten Datenbanken (ARTIKEL, ARTI_ART) konnte nicht geöffnet werden. Funktion wird abgebrochen!");
                }

                if (datArtikel.isValid()) datArtikel.close();
                if (datISArt.isValid()) datISArt.close();
            }

            frmWait.Close();
            frmWait.Dispose();

            System.Windows.Forms.MessageBox.Show("Funktion \"Stammdaten ISHOPART setzen\" beendet!");

            return nRet;
        }

        /// <summary>
        /// Replaces the currency code strWaehrungALT with strWaehrungNEU in every known currency
        /// field of every .dbf file in the data folder, and optionally makes strHauswaehrung the
        /// home currency. Returns -1 when the new currency, or a given home currency, is missing
        /// from WAEHRUNG, otherwise 0 even if single files failed; such files are reported by
        /// message box and skipped. With bExclusive, files are opened exclusively and re-indexed
        /// after changes; otherwise they are opened shared and need a selectable default index.
        /// </summary>
        public static int aendereWaehrung(string strWaehrungALT, string strWaehrungNEU, string strHauswaehrung, bool bExclusive)
        {
            string[] arrFiles;
            List<string> listFelder;
            List<string> listFelderWaehrung;
            bool bModified;
            int nPos;
            string strFType;
            bool bLockRec;
            int nAnz,  nSchritt, nSatz, nAnzDateien;

            #region Prüfung: Ist strWaehrungNEU und ggf. strHauswaehrung in WAEHRUNG.DBF vorhanden?
            using (DBDatei datWaehrung = new DBDatei())
            {
                // If WAEHRUNG cannot be opened, a message is shown and the run carries on without
                // the existence check.
                if (datWaehrung.OpenDatei("WAEHRUNG", bExclusive ? DBDatei.EXCLUSIVE : DBDatei.SHARED) == DBCode.__r4success)
                {
                    bool bWNeuPresent = false, bHauswaehrung = false;
                    datWaehrung.HISTop();
                    while (!datWaehrung.eof())
                    {
                        // Record codes are upper-cased and trimmed, while the parameters are
                        // compared as passed and normalised only further down, so a match needs
                        // them already upper-case without padding.
                        if (datWaehrung.GetStr("KURZ").ToUpper().Trim() == strWaehrungNEU)
                            bWNeuPresent = true;
                        // An empty home currency means none is to be set; it skips this check as
                        // well as all home-currency handling below.
                        if (strHauswaehrung != string.Empty && datWaehrung.GetStr("KURZ").ToUpper().Trim() == strHauswaehrung)
                            bHauswaehrung = true;
                        datWaehrung.HISSkip();
                    }
                    datWaehrung.close();

                    if (!bWNeuPresent)
                    {
                        System.Windows.Forms.MessageBox.Show(string.Format("Die neue Währung {0} existiert nicht! Funktion wird abgebrochen!", strWaehrungNEU));
                        return -1;
                    }
                    else if (strHauswaehrung != string.Empty && !bHauswaehrung)
                    {
                        System.Windows.Forms.MessageBox.Show(string.Format("Die Hauswährung {0} existiert nicht! Funktion wird abgebrochen!", strHauswaehrung));
                        return -1;
                    }
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show("Die Datei \"WAEHRUNG.DBF\" kann nicht bearbeitet werden!");
                }
            }
            #endregion

            // Candidate field names; which of them a file really has, and with which type, is
            // decided per file. WAEHRDAT, WAEHRBET and WAEHRKURS never get a currency code
            // themselves; they are only reset alongside WAEHRUNG.
            listFelderWaehrung = new List<string>();
            listFelderWaehrung.Add("EKWAEHRUNG");
            listFelderWaehrung.Add("FREMDWAEHR");
            listFelderWaehrung.Add("HWAEHRUNG");
            listFelderWaehrung.Add("IMPOEKWAEH");
            listFelderWaehrung.Add("IMPOVKWAEH");
            listFelderWaehrung.Add("INWAEHR");
            listFelderWaehrung.Add("INWAEHRUNG");
            listFelderWaehrung.Add("LIEFWAEHR");
            listFelderWaehrung.Add("MANDWAEHR");
            listFelderWaehrung.Add("MWAEHRUNG");
            listFelderWaehrung.Add("SYSWAEHR");
            listFelderWaehrung.Add("VKWAEHRUNG");
            listFelderWaehrung.Add("VONWAEHR");
            listFelderWaehrung.Add("WAEHRBET");
            listFelderWaehrung.Add("WAEHRDAT");
            listFelderWaehrung.Add("WAEHRKURS");
            listFelderWaehrung.Add("WAEHRUNG");

            strWaehrungALT = strWaehrungALT.ToUpper().Trim();
            strWaehrungNEU = strWaehrungNEU.ToUpper().Trim();
            strHauswaehrung = strHauswaehrung.ToUpper().Trim();
            // Only the top level of the data folder is scanned; each file is then opened by its
            // upper-cased name without extension.
            arrFiles = Directory.GetFiles(DBCode.GetDBF(), "*.dbf", SearchOption.TopDirectoryOnly);
            nAnzDateien = arrFiles.Length;

            AI_WaitForm frmWait = new AI_WaitForm();
            frmWait.NoEscape = true;
            frmWait.Text = string.Format("Währung ändern");
            frmWait.m_ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            frmWait.m_LbText.Text = "";
            frmWait.Show();

            DBDatei dat = new DBDatei();
            string strDateiName = "";
            for (int i = 0; i < arrFiles.Length; i++)
            {
                try
                {
                    strDateiName = Path.GetFileNameWithoutExtension(arrFiles[i]).ToUpper();
                    // The counter i is zero-based, so the first of 40 files shows as 0/40.
                    frmWait.m_LbText.Text = string.Format("Datei {0}/{1}: {2}", i, nAnzDateien, strDateiName);
                    frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;
                    frmWait.Refresh();

                    bModified = false;
                    // These three files are left out only in exclusive mode.
                    if (bExclusive && (strDateiName == "BENULOCK" || strDateiName == "LANG049" || strDateiName == "DICTIO"))
                        continue;

                    // prüfen, welche der Währungsfelder mit passendem Typ vorhanden sind
                    listFelder = new List<string>();
                    // A fresh DBDatei per file; it is disposed at the end of the iteration, or
                    // early when no field qualifies.
                    dat = new DBDatei();
                    if (dat.OpenDatei(strDateiName, bExclusive ? DBDatei.EXCLUSIVE : DBDatei.SHARED, !bExclusive) == DBCode.__r4success)
                    {
                        // In exclusive mode the file is walked without selecting an index; in
                        // shared mode the default index must be selectable, otherwise the file is
                        // left alone.
                        if (bExclusive || dat.select() == DBCode.__r4success)
                        {
                            // für Progressbar-Schrittweite
                            nAnz = dat.recCount();
                            nSchritt = Math.Max(1, (nAnz / 5000) * 10);
                            nSatz = 0;
                            frmWait.setRange(nSatz, nAnz, 1);
                            frmWait.m_ProgressBar.Value = frmWait.m_ProgressBar.Minimum;

                            foreach (string strFeld in listFelderWaehrung)
                            {
                                try
                                {
                                    // GetFeldPos gives a positive position for an existing field,
                                    // and GetFeldName returns the type code through its out
                                    // parameter; an exception while probing one field skips only
                                    // that field.
                                    nPos = dat.GetFeldPos(strFeld);
                                    if (nPos > 0)
                                    {
                                        dat.GetFeldName(nPos, out strFType);
                                        // A field counts only with the expected dBASE type: D
                                        // (date) for WAEHRDAT, N (numeric) for WAEHRBET and
                                        // WAEHRKURS, C (character) for every code field. Example:
                                        // a numeric WAEHRUNG field is ignored.
                                        switch (strFeld)
                                        {
                                            case "WAEHRDAT":
                                                if (strFType != "D")
                                                    break;
                                                listFelder.Add(strFeld);
                                                break;
                                            case "WAEHRBET":
                                            case "WAEHRKURS":
                                                if (strFType != "N")
                                                    break;
                                                listFelder.Add(strFeld);
                                                break;
                                            default:
                                                if (strFType == "C")
                                                    listFelder.Add(strFeld);
                                                break;
                                        }
                                    }
                                }
                                catch
                                { }
                            }

                            // Files without any qualifying field are closed at once, so their
                            // records are never read.
                            if (listFelder.Count < 1)
                            {
                                dat.close();
                                dat.Dispose();
                                continue;
                            }

                            dat.top();
                            if (dat.deleted()) dat.HISSkip();
                            while (!dat.eof())
                            {
                                nSatz++;
                                if (nSatz == 1 || nAnz < 1000 || nSatz % nSchritt == 0)
                                {
                                    frmWait.m_ProgressBar.Value = nSatz;
                                }

                                // bLockRec covers all fields of this record; the lock is tried at
                                // the first change and released once after the field loop.
                                bLockRec = false;
                                foreach (string strFeld in listFelder)
                                {
                                    if (strFeld == "WAEHRUNG")
                                    {
                                        if (dat.GetStr(strFeld).ToUpper().Trim() == strWaehrungALT)
                                        {
                                            // bModified is raised on a match even when the lock
                                            // fails, so the file is still re-indexed in exclusive
                                            // mode.
                                            bModified = true;
                                            if (!bLockRec)
                                                bLockRec = dat.HISLock();
                                            if (bLockRec)
                                                dat.Put(strFeld, strWaehrungNEU);
                                        }
                                        // Only in these files is a code equal to the home currency
                                        // blanked, and a blank code then clears the related date,
                                        // amount and rate fields.
                                        if (strDateiName == "ART_EING" || strDateiName == "ART_EINP" || strDateiName == "DISPPREI" ||
                                            strDateiName == "DISPPREP" || strDateiName == "DISPPVOR" || strDateiName == "PREISGRP" ||
                                            strDateiName == "MANPRGR")
                                        {
                                            // Runs after the replacement above on the same field,
                                            // so the home-currency check follows the old-to-new
                                            // swap.
                                            if (strHauswaehrung != string.Empty && dat.GetStr(strFeld).ToUpper().Trim() == strHauswaehrung)
                                            {
                                                bModified = true;
                                                if (!bLockRec)
                                                    bLockRec = dat.HISLock();
                                                if (bLockRec)
                                                    dat.Put(strFeld, "");
                                            }

                                            // This also catches codes that were blank before the
                                            // run, so every record without a currency in these
                                            // files gets an empty date value and amount and rate
                                            // 0, each only where the file has that field with the
                                            // right type. bModified is set here even if none of
                                            // those fields exist.
                                            if (strHauswaehrung != string.Empty && dat.GetTrim(strFeld) == string.Empty)
                                            {
                                                bModified = true;
                                                if (listFelder.Contains("WAEHRDAT"))
                                                {
                                                    if (!bLockRec)
                                                        bLockRec = dat.HISLock();
                                                    if (bLockRec)
                                                        dat.Put("WAEHRDAT", "  .  .    ");
                                                }
                                                if (listFelder.Contains("WAEHRBET"))
                                                {
                                                    if (!bLockRec)
                                                        bLockRec = dat.HISLock();
                                                    if (bLockRec)
                                                        dat.Put("WAEHRBET", 0);
                                                }
                                                if (listFelder.Contains("WAEHRKURS"))
                                                {
                                                    if (!bLockRec)
                                                        bLockRec = dat.HISLock();
                                                    if (bLockRec)
                                                        dat.Put("WAEHRKURS", 0);
                                                }
                                            }
                                        }
                                    }
                                    else if (strFeld != "WAEHRDAT" && strFeld != "WAEHRBET" && strFeld != "WAEHRKURS" && dat.GetStr(strFeld).ToUpper().Trim() == strWaehrungALT)
                                    {
                                        bModified = true;
                                        if (!bLockRec)
                                            bLockRec = dat.HISLock();
                                        if (bLockRec)
                                            dat.Put(strFeld, strWaehrungNEU);
                                    }
                                }
                                // One unlock per record, pairing with the single lock taken above.
                                if (bLockRec)
                                    dat.unlock();
                                dat.HISSkip();
                            }

                            dat.close();
                            // Changed files are re-indexed only in exclusive mode, by reopening
                            // them exclusively after the pass.
                            if (bModified && bExclusive)
                                if (dat.OpenDatei(strDateiName, DBDatei.EXCLUSIVE) == DBCode.__r4success)
                                {
                                    dat.Reindex();
                                    dat.close();
                                }
                        }
                    }
                    if (dat != null)
                        dat.Dispose();
                }
                catch (Exception)
                {
                    // Any exception while processing a file reports that file and moves on to the
                    // next; the run itself goes on.
                    System.Windows.Forms.MessageBox.Show(string.Format("Datei \"{0}\" konnte nicht oder nicht vollständig bearbeitet werden. Datei wird übersprungen!", strDateiName));
                }
            }

            frmWait.Close();
            frmWait.Dispose();

            // The home currency is written to SYSTEM.MEM as P_WAEHR after all files are processed,
            // failed files included.
            if (strHauswaehrung != string.Empty)
                DBMem.SetMemStr("SYSTEM.MEM", "P_WAEHR", strHauswaehrung, true);

            System.Windows.Forms.MessageBox.Show("Funktion \"Währung ändern\" beendet!");

            return 0;
        }

        /// <summary>
        /// Writes the 13-character EAN codes from EAN_CODE to a CSV file the user chooses, one per
        /// line. With bMitBestand each line becomes code;stock;price for the code's size, the stock
        /// taken from the BGR fields of the ARTDAT record found by article number plus
        /// AI_Einstellungen.SumZeiFIL(), the price from the article's active price for mandant "01"
        /// at that size. Nothing happens if the dialog is cancelled.
        /// </summary>
        public static void GTIN_Tabelle_Ausspielen(bool bMitBestand = false)
        {
            string strZeiFil = AI_Einstellungen.SumZeiFIL();
            System.Windows.Forms.SaveFileDialog saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            saveFileDialog1.Filter = "csv Dateien (*.csv)|*.csv|alle Dateien (*.*)|*.*";
            saveFileDialog1.FilterIndex = 1;
            saveFileDialog1.RestoreDirectory = true;
            if (saveFileDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                // The decimal separator for prices comes from HISMaintenance.ini in the user
                // folder and defaults to a point.
                string strIni = DBCode.GetUSER() + "HISMaintenance.ini";
                string strDez = MiroRoNET.GetIni("GTIN_Tabelle_Ausspielen", "DezimaltrennerVKPreis", ".", strIni);

                DBDatei datAEAN = new DBDatei("EAN_CODE");
                DBDatei datArt = new DBDatei("ARTDAT");
                // Indexes are selected only on tables that opened; EAN_IART sets the order in
                // which codes are exported.
                if (datAEAN.isValid())
                    datAEAN.select("EAN_IART");
                if (datArt.isValid())
                    datArt.select("ARTDAT");
                if (!datAEAN.isValid() || !datArt.isValid())
                {
                    datAEAN.close();
                    datArt.close();
                    System.Windows.Forms.MessageBox.Show("Die Datendank \"EAN_CODE\" konnte nicht geöffnet werden!");
                    return;
                }

                int nBestand = 0;
                double dPreis = 0.0;
                string strIARTNR = "000000";
                // Per-size caches for the current article, indexed by size minus 1, so size 1 sits
                // in slot 0; they are refilled whenever the article number changes.
                int[] hnBestand = new int[AI_Einstellungen.MaxGroesse];
                double[] hdPreis = new double[AI_Einstellungen.MaxGroesse];
                AI_WaitForm frmWait = new AI_WaitForm();
                frmWait.NoEscape = true;
                frmWait.Text = string.Format("GTIN-Tabelle wird ausgespielt");
                frmWait.NachfrageAbbrechen = false;
                // The bar's range is the full record count of EAN_CODE, deleted records included.
                frmWait.setRange(0, datAEAN.recCount(), 1);
                frmWait.Show();

                // FileMode.Create overwrites an existing file of that name; text is written with
                // Encoding.Default.
                System.IO.FileStream fileStream1 = new System.IO.FileStream(saveFileDialog1.FileName, System.IO.FileMode.Create);
                using (System.IO.StreamWriter sw = new System.IO.StreamWriter(fileStream1, System.Text.Encoding.Default))
                {
                    string strPreisGrp;
                    datAEAN.top();

                    using (AI_Artikel cmArticle = new AI_Artikel())
                    {
                        while (!datAEAN.eof())
                        {
                            // The bar advances once per loop pass, deleted records included,
                            // matching the recCount range.
                            frmWait.stepIt();

                            if (datAEAN.deleted())
                                datAEAN.HISSkip();
                            else
                            {
                                // Codes with any other trimmed length are skipped entirely.
                                if (datAEAN.GetTrim("CODE").Length == 13)
                                {
                                    if (bMitBestand)
                                    {
                                        // Stock and prices are reloaded only when the article
                                        // number differs from the last exported one, so
                                        // consecutive codes of one article share a single load.
                                        if (strIARTNR != datAEAN.GetTrim("IARTNR"))
                                        {
                                            // An article that fails to load gets price 0 for all
                                            // sizes rather than keeping the previous article's
                                            // prices; missing stock is zeroed the same way below.
                                            if (cmArticle.loadWithIArtNr(datAEAN.GetTrim("IARTNR")))
                                            {
                                                for (int i = 1; i <= AI_Einstellungen.MaxGroesse; i++)
                                                {
                                                    hdPreis[i - 1] = cmArticle.getAktivPreisMandant("01", i, out strPreisGrp);
                                                }
                                            }
                                            else
                                            {
                                                for (int i = 1; i <= AI_Einstellungen.MaxGroesse; i++)
                                                {
                                                    hdPreis[i - 1] = 0;
                                                }
                                            }

                                            if (datArt.HISSeek(datAEAN.GetTrim("IARTNR") + strZeiFil) == DBCode.__r4success)
                                            {
                                                for (int i = 1; i <= AI_Einstellungen.MaxGroesse; i++)
                                                {
                                                    hnBestand[i - 1] = datArt.GetInt(string.Format("BGR{0}", i));
                                                }
                                            }
                                            else
                                            {
                                                for (int i = 1; i <= AI_Einstellungen.MaxGroesse; i++)
                                                {
                                                    hnBestand[i - 1] = 0;
                                                }
                                            }

                                            strIARTNR = datAEAN.GetTrim("IARTNR");
                                        }
                                        // A size of 0 or below has no slot and is written with
                                        // stock 0 and price 0.
                                        if (datAEAN.GetInt("Groesse") > 0)
                                        {
                                            nBestand = hnBestand[datAEAN.GetInt("Groesse") - 1];
                                            dPreis = hdPreis[datAEAN.GetInt("Groesse") - 1];
                                        }
                                        else
                                        {
                                            nBestand = 0;
                                            dPreis = 0;
                                        }
                                        // The price is formatted with two decimals in invariant
                                        // culture and its point replaced by the configured
                                        // separator: stock 4, price 19.9 and separator "," give
                                        // CODE;4;19,90.
                                        sw.WriteLine(string.Format("{0};{1};{2}", datAEAN.GetTrim("CODE"), nBestand, string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.00}", dPreis).Replace(".", strDez)));
                                    }
                                    else
                                    {
                                        sw.WriteLine(datAEAN.GetTrim("CODE"));
                                    }
                                }

                                datAEAN.HISSkip();
                            }
                        }
                    }
                }
                fileStream1.Close();

                datAEAN.close();
                datArt.close();
                frmWait.Close();
                frmWait.Dispose();
            }
        }

        /// <summary>
        /// Deletes EAN_CODE records whose size lies outside the article's size range GRANF to
        /// GREND, and logs them. The range comes from MANPRGR for the main mandant and variant 01,
        /// or from PREISGRP when MANPRGR has none. A copy of EAN_CODE.DBF is taken first and
        /// removed again if nothing was deleted. bAutoModus suppresses all dialogs and appends to
        /// strProtokollDatei; otherwise the user picks the protocol file, the passed path stays if
        /// the dialog is cancelled, and the file is overwritten.
        /// </summary>
        public static void pruefeGTIN_GrAnf_GrEnd(bool bAutoModus, string strProtokollDatei)
        {
            // Size-range caches per article number. An article is entered only when one of the two
            // tables has a range, so articles without one are sought again for each of their
            // codes.
            SortedList<string, int> cmGrAnf = new SortedList<string, int>();
            SortedList<string, int> cmGrEnd = new SortedList<string, int>();
            // Deleted codes grouped by article, then size, without duplicates; the sorted lists
            // give the protocol its order by article and size.
            SortedList<string, SortedList<int, List<string>>> cmGTINloeschen = new SortedList<string, SortedList<int, List<string>>>();
            string strIArtNr, strMandant, strVariante;
            int nGroesse;

            int nMaxGroesse;
            using (AI_Einstellungen cmSetup = new AI_Einstellungen())
            {
                nMaxGroesse = cmSetup.getMaxGroesse();
            }

            strMandant = AI_Mandant.getHauptMandant();
            strVariante = "01"; // ist VARIANTE immer 01

            using (DBDatei datAEAN = new DBDatei("EAN_CODE"))
            using (DBDatei datPReiGRP = new DBDatei("PREISGRP"))
            using (DBDatei datMANPRGR = new DBDatei("MANPRGR"))
            {
                // All three tables must open and select their indexes; the seeks below rely on the
                // MANPRGR and PREISGRP indexes.
                if (!datAEAN.isValid() || datAEAN.select() != DBCode.__r4success || !datPReiGRP.isValid() || datPReiGRP.select("PREISGRP") != DBCode.__r4success ||
                    !datMANPRGR.isValid() || datMANPRGR.select("MANPRGR") != DBCode.__r4success)
                {
                    System.Windows.Forms.MessageBox.Show("Ein der benötigten Datendank \"EAN_CODE\", \"PREISGRP\" oder \"MANPRGR\" konnte nicht geöffnet werden!");

                    if (datAEAN.isValid())
                        datAEAN.close();
                    if (datPReiGRP.isValid())
                        datPReiGRP.close();
                    if (datMANPRGR.isValid())
                        datMANPRGR.close();

                    return;
                }

                string strDir = DBCode.GetDBF() + @"BACKUP";
                if (!System.IO.Directory.Exists(strDir))
                    System.IO.Directory.CreateDirectory(strDir);
                // Each run gets its own backup folder named from the current time as
                // yyyyMMdd_HHmmss, down to the second.
                strDir = string.Format(@"{0}\Korrektur_GTIN_GRANF_GREND_{1:yyyyMMdd_HHmmss}\", strDir, DateTime.Now);
                if (!System.IO.Directory.Exists(strDir))
                    System.IO.Directory.CreateDirectory(strDir);

                // The copy is taken before any record is deleted, so it holds the table as it was
                // before the run.
                System.IO.File.Copy(DBCode.GetDBF() + "EAN_CODE.DBF", strDir + "EAN_CODE.DBF");

                AI_WaitForm frmWait = new AI_WaitForm();
                frmWait.NoEscape = true;
                frmWait.Text = string.Format("GTIN-Tabelle wird geprüft");
                frmWait.NachfrageAbbrechen = false;
                frmWait.setRange(0, datAEAN.recCount(), 1);
                frmWait.Show();

                datAEAN.top();
                while (!datAEAN.eof())
                {
                    frmWait.stepIt();
                    if (datAEAN.deleted())
                        datAEAN.HISSkip();
                    else
                    {
                        strIArtNr = datAEAN.GetTrim("IARTNR");
                        if (!cmGrAnf.ContainsKey(strIArtNr))
                        {
                            if (datMANPRGR.HISSeek(strMandant + strIArtNr + strVariante) == DBCode.__r4success)
                            {
                                // Both bounds are cached together, so cmGrEnd has a key whenever
                                // cmGrAnf does.
                                cmGrAnf.Add(strIArtNr, datMANPRGR.GetInt("GRANF"));
                                cmGrEnd.Add(strIArtNr, datMANPRGR.GetInt("GREND"));
                            }
                            else if (datPReiGRP.HISSeek(strIArtNr + strVariante) == DBCode.__r4success)
                            {
                                cmGrAnf.Add(strIArtNr, datPReiGRP.GetInt("GRANF"));
                                cmGrEnd.Add(strIArtNr, datPReiGRP.GetInt("GREND"));
                            }
                        }

                        if (cmGrAnf.ContainsKey(strIArtNr))
                        {
                            nGroesse = datAEAN.GetInt("GROESSE");
                            // Example: with GRANF 3 and GREND 10, sizes 1, 2 and 11 are deleted
                            // and sizes 3 to 10 stay.
                            if (nGroesse < cmGrAnf[strIArtNr] || nGroesse > cmGrEnd[strIArtNr])
                            {
                                if (!cmGTINloeschen.ContainsKey(strIArtNr))
                                    cmGTINloeschen.Add(strIArtNr, new SortedList<int, List<string>>());
                                if (!cmGTINloeschen[strIArtNr].ContainsKey(nGroesse))
                                    cmGTINloeschen[strIArtNr].Add(nGroesse, new List<string>());
                                // A code repeated for the same article and size is logged once.
                                if (!cmGTINloeschen[strIArtNr][nGroesse].Contains(datAEAN.GetTrim("CODE")))
                                    cmGTINloeschen[strIArtNr][nGroesse].Add(datAEAN.GetTrim("CODE"));

                                // The code is logged even when the lock fails and the record is
                                // not deleted.
                                if (datAEAN.HISLock())
                                {
                                    datAEAN.LoeschSatz();
                                    datAEAN.unlock();
                                }
                            }
                        }
                        else if (!bAutoModus)
                        {
                            // In interactive mode each unchecked code raises its own message box.
                            System.Windows.Forms.MessageBox.Show(string.Format("Für Artikel {0} ist weder in \"MANPRGR\" noch in \"PREISGRP\" ein Größenbereich hinterlegt. Die GTIN {1} (Größe {2}) wird nicht geprüft.",
                                strIArtNr, datAEAN.GetTrim("CODE"), datAEAN.GetTrim("GROESSE")));
                        }

                        datAEAN.HISSkip();
                    }
                }

                frmWait.Close();
                frmWait.Dispose();

                if (datAEAN.isValid())
                    datAEAN.close();
                if (datPReiGRP.isValid())
                    datPReiGRP.close();
                if (datMANPRGR.isValid())
                    datMANPRGR.close();

                // With deletions the protocol is written and the backup kept; without deletions
                // the backup is removed and success is reported.
                if (cmGTINloeschen.Count > 0)
                {
                    if (!bAutoModus)
                    {
                        // The current directory is saved and restored around the dialog, because a
                        // SaveFileDialog can change it.
                        string strCurrDir = Environment.CurrentDirectory;
                        System.Windows.Forms.SaveFileDialog dialogCSVprotocol = new System.Windows.Forms.SaveFileDialog();
                        dialogCSVprotocol.Filter = "Text-Dateien (*.csv)|*.csv";
                        if (dialogCSVprotocol.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                            strProtokollDatei = dialogCSVprotocol.FileName;
                        Environment.CurrentDirectory = strCurrDir;
                    }

                    // With no protocol path, in auto mode or after a cancelled dialog with none
                    // passed, the deletions are not logged while the backup is kept.
                    if (strProtokollDatei != null && strProtokollDatei != string.Empty)
                    {
                        // Appends in auto mode so repeated runs accumulate; overwrites when run
                        // interactively.
                        using (StreamWriter sw = new StreamWriter(strProtokollDatei, bAutoModus))
                        {
                            sw.WriteLine("IARTNR, GROESSE, GTIN");
                            foreach (KeyValuePair<string, SortedList<int, List<string>>> kv in cmGTINloeschen)
                            {
                                foreach (KeyValuePair<int, List<string>> kv2 in kv.Value)
                                {
                                    foreach (string strGTIN in kv2.Value)
                                        sw.WriteLine(string.Format("{0},{1:D02},{2}", kv.Key, kv2.Key, strGTIN));
                                }
                            }
                            sw.Close();
                        }
                    }
                }
                else
                {
                    try
                    {
                        // Removing the unneeded backup is best effort; a failure leaves the folder
                        // in place.
                        System.IO.File.Delete(strDir + "EAN_CODE.DBF");
                        System.IO.Directory.Delete(strDir);
                    }
                    catch
                    { }

                    if (!bAutoModus)
                        System.Windows.Forms.MessageBox.Show("OK!");
                    else if (strProtokollDatei != null && strProtokollDatei != string.Empty)
                    {
                        // In auto mode a table that needed no change is still noted in the
                        // protocol, appended.
                        using (StreamWriter sw = new StreamWriter(strProtokollDatei, true))
                        {
                            sw.WriteLine("Tabelle EAN_CODE ok. (Es wurden keine Einträge gelöscht)");
                            sw.Close();
                        }
                    }
                }
            }
        }
    }
}
