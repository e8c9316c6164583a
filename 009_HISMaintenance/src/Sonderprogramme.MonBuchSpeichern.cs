/*
 * Books quantities and amounts into monthly article and goods-group statistics, and renumbers or
 * removes branches across the .dbf tables of the data directory. Each of the six MonBuch helpers
 * seeks a record by a key concatenated from its string parameters, appends and keys a new record
 * when the seek fails, locks it, adds counts and amounts with AddWert and unlocks it.
 * aendereFilialNr checks FILIALEN (and FILSTAT for cash-register numbers) first, then walks every
 * .dbf file, finds which fields from a fixed list it has, and rewrites matching values record by
 * record. loescheFilialen collects the registers of the doomed branches, moves FILIALEN to the end
 * of the file list, then clears, substitutes or deletes matching records per file, packs and
 * reindexes exclusively opened files, and ends with a chain of bereinigeReferenzen passes.
 */
using TaldeVik;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace HISMaintenance
{
    // Inc_Reparieren
    public static partial class Sonderprogramme
    {
        /// <summary>
        /// Adds goods receipt figures for one article, branch, year and month to ART_MON. The
        /// caller passes an open ART_MON handle. Amounts are multiplied by the quantity and by 10
        /// before being added: 3 pieces at a VK1 of 19.99 add 3 to EINGANG and 599.7 to EING_VK.
        /// Omitted prices default to 0, so only the quantity grows then.
        /// </summary>
        private static void MonBuch_ART_MON_EingSpeich(ref DBDatei ART_MON, string strIArtNr, string strFiliale, string strJahr, string strMonat, int iAnzahl, [Optional][DefaultParameterValue(0.0)] double dEKbrutto, [Optional][DefaultParameterValue(0.0)] double dEKnetto, [Optional][DefaultParameterValue(0.0)] double dVK1)
        {
            // The key is article, branch, year and month joined without separators. A failed seek
            // means no row exists yet for this combination, so one is created.
            if (ART_MON.HISSeek(strIArtNr + strFiliale + strJahr + strMonat) != DBCode.__r4success)
            {
                // A new record is appended, locked and given its four key fields before any value
                // is added, so the AddWert calls below always work on a keyed row.
                ART_MON.NeuAppend();
                ART_MON.HISLock();
                ART_MON.Put("IARTNR", strIArtNr);
                ART_MON.Put("FILIALE", strFiliale);
                ART_MON.Put("JAHR", strJahr);
                ART_MON.Put("MONAT", strMonat);
                // Unlike the goods-group helpers, the ART_MON helpers flush the freshly keyed
                // record before the figures are added.
                ART_MON.flush();
            }
            else ART_MON.HISLock();
            // Quantities go in unscaled; every monetary field in ART_MON gets quantity times price
            // times 10.
            ART_MON.AddWert("EINGANG", iAnzahl);
            ART_MON.AddWert("EING_VK", iAnzahl * dVK1 * 10.0);
            ART_MON.AddWert("EING_EKB", iAnzahl * dEKbrutto * 10.0);
            ART_MON.AddWert("EING_EKN", iAnzahl * dEKnetto * 10.0);
            // The lock taken on either branch of the seek is released here after all additions.
            ART_MON.unlock();
        }

        /// <summary>
        /// Adds sales figures for one article, branch, year and month to ART_MON, using the same
        /// seek-or-create pattern as the receipt helper. dVKist is the price actually charged and
        /// dVKsoll the target price; both feed separate totals. Example: 2 pieces sold at 9.99
        /// against a target of 12.99 add 2 to VERKAUF, 199.8 to UMSATZ and 259.8 to VERK_VK, but
        /// nothing to REG_VERK.
        /// </summary>
        private static void MonBuch_ART_MON_UmsSpeich(ref DBDatei ART_MON, string strIArtNr, string strFiliale, string strJahr, string strMonat, int iAnzahl, [Optional][DefaultParameterValue(0.0)] double dEKbrutto, [Optional][DefaultParameterValue(0.0)] double dEKnetto, [Optional][DefaultParameterValue(0.0)] double dVKist, [Optional][DefaultParameterValue(0.0)] double dVKsoll)
        {
            // Same key layout as the receipt helper, so receipts and sales for one month land in
            // the same row.
            if (ART_MON.HISSeek(strIArtNr + strFiliale + strJahr + strMonat) != DBCode.__r4success)
            {
                ART_MON.NeuAppend();
                ART_MON.HISLock();
                ART_MON.Put("IARTNR", strIArtNr);
                ART_MON.Put("FILIALE", strFiliale);
                ART_MON.Put("JAHR", strJahr);
                ART_MON.Put("MONAT", strMonat);
                ART_MON.flush();
            }
            else ART_MON.HISLock();
            ART_MON.AddWert("VERKAUF", iAnzahl);
            // Counted as a regular sale only when charged and target price are exactly equal as
            // doubles; with both prices omitted they are both 0 and the sale counts as regular.
            if (dVKist == dVKsoll) ART_MON.AddWert("REG_VERK", iAnzahl);
            // Actual revenue uses dVKist, the target revenue in VERK_VK uses dVKsoll; both are
            // scaled by 10 like the other ART_MON amounts.
            ART_MON.AddWert("UMSATZ", iAnzahl * dVKist * 10.0);
            ART_MON.AddWert("VERK_VK", iAnzahl * dVKsoll * 10.0);
            ART_MON.AddWert("VERK_EKB", iAnzahl * dEKbrutto * 10.0);
            ART_MON.AddWert("VERK_EKN", iAnzahl * dEKnetto * 10.0);
            ART_MON.unlock();
        }

        /// <summary>
        /// Adds goods receipt figures to WG_MONAT for one combination of goods group, branch,
        /// month, year, price range, supplier, colour and season. Here the amounts are added
        /// unscaled: 4 pieces at a VK1 of 25.00 add 100.0 to EING_VK.
        /// </summary>
        private static void MonBuch_WG_MONAT_EingSpeich(ref DBDatei WG_MONAT, string strWG, string strFiliale, string strMonat, string strJahr, string strPreislage, string strLieferant, string strFarbe, string strSaison, int iAnzahl, [Optional][DefaultParameterValue(0.0)] double dEKbrutto, [Optional][DefaultParameterValue(0.0)] double dEKnetto, [Optional][DefaultParameterValue(0.0)] double dVK1)
        {
            // In this key the month comes before the year, the reverse of ART_MON, so callers must
            // pass strMonat and strJahr in their own parameter positions.
            if (WG_MONAT.HISSeek(strWG + strFiliale + strMonat + strJahr + strPreislage + strLieferant + strFarbe + strSaison) != DBCode.__r4success)
            {
                // The new row gets all eight key fields while locked; NUMMER receives the goods
                // group and FUERSAIS the season.
                WG_MONAT.NeuAppend();
                WG_MONAT.HISLock();
                WG_MONAT.Put("NUMMER", strWG);
                WG_MONAT.Put("FILIALE", strFiliale);
                WG_MONAT.Put("MONAT", strMonat);
                WG_MONAT.Put("JAHR", strJahr);
                WG_MONAT.Put("PREISLAGE", strPreislage);
                WG_MONAT.Put("LIEFERANT", strLieferant);
                WG_MONAT.Put("FARBE", strFarbe);
                WG_MONAT.Put("FUERSAIS", strSaison);
            }
            else WG_MONAT.HISLock();
            // All four figures are quantity or quantity times price, without the factor 10 used in
            // ART_MON.
            WG_MONAT.AddWert("EINGANG", iAnzahl);
            WG_MONAT.AddWert("EING_VK", iAnzahl * dVK1);
            WG_MONAT.AddWert("EING_EKB", iAnzahl * dEKbrutto);
            WG_MONAT.AddWert("EING_EKN", iAnzahl * dEKnetto);
            WG_MONAT.unlock();
        }

        /// <summary>
        /// Adds sales figures to WG_MONAT for the same eight-part key as the receipt helper.
        /// Example: 5 pieces sold at 30.00 against a target of 30.00 add 5 to both VERKAUF and
        /// REGVERK, and 150.0 to both UMSATZ and SOLL_UMS.
        /// </summary>
        private static void MonBuch_WG_MONAT_UmsSpeich(ref DBDatei WG_MONAT, string strWG, string strFiliale, string strMonat, string strJahr, string strPreislage, string strLieferant, string strFarbe, string strSaison, int iAnzahl, [Optional][DefaultParameterValue(0.0)] double dEKbrutto, [Optional][DefaultParameterValue(0.0)] double dEKnetto, [Optional][DefaultParameterValue(0.0)] double dVKist, [Optional][DefaultParameterValue(0.0)] double dVKsoll)
        {
            if (WG_MONAT.HISSeek(strWG + strFiliale + strMonat + strJahr + strPreislage + strLieferant + strFarbe + strSaison) != DBCode.__r4success)
            {
                WG_MONAT.NeuAppend();
                WG_MONAT.HISLock();
                WG_MONAT.Put("NUMMER", strWG);
                WG_MONAT.Put("FILIALE", strFiliale);
                WG_MONAT.Put("MONAT", strMonat);
                WG_MONAT.Put("JAHR", strJahr);
                WG_MONAT.Put("PREISLAGE", strPreislage);
                WG_MONAT.Put("LIEFERANT", strLieferant);
                WG_MONAT.Put("FARBE", strFarbe);
                WG_MONAT.Put("FUERSAIS", strSaison);
            }
            else WG_MONAT.HISLock();
            WG_MONAT.AddWert("VERKAUF", iAnzahl);
            // Same exact-equality rule as in ART_MON, but the regular-sales field here is named
            // REGVERK and the target revenue SOLL_UMS.
            if (dVKist == dVKsoll) WG_MONAT.AddWert("REGVERK", iAnzahl);
            WG_MONAT.AddWert("UMSATZ", iAnzahl * dVKist);
            WG_MONAT.AddWert("SOLL_UMS", iAnzahl * dVKsoll);
            WG_MONAT.AddWert("VERK_EKB", iAnzahl * dEKbrutto);
            WG_MONAT.AddWert("VERK_EKN", iAnzahl * dEKnetto);
            WG_MONAT.unlock();
        }

        /// <summary>
        /// Adds goods receipt figures to WG_SAIS, keyed by goods group, branch, selling season,
        /// price range, supplier, colour and target season. strInSaison fills SAISON and strSaison
        /// fills FUERSAIS. EING_VK is added unscaled, while the two purchase-price sums get the
        /// factor 10: 2 pieces at an EK of 8.50 add 170.0 to EING_EKB.
        /// </summary>
        private static void MonBuch_WG_SAIS_EingSpeich(ref DBDatei WG_SAIS, string strWG, string strFiliale, string strInSaison, string strPreislage, string strLieferant, string strFarbe, string strSaison, int iAnzahl, [Optional][DefaultParameterValue(0.0)] double dEKbrutto, [Optional][DefaultParameterValue(0.0)] double dEKnetto, [Optional][DefaultParameterValue(0.0)] double dVK1)
        {
            // Seven parts are joined without separators, so each must be passed in the form stored
            // in the index for the seek to find an existing row.
            if (WG_SAIS.HISSeek(strWG + strFiliale + strInSaison + strPreislage + strLieferant + strFarbe + strSaison) != DBCode.__r4success)
            {
                WG_SAIS.NeuAppend();
                WG_SAIS.HISLock();
                WG_SAIS.Put("NUMMER", strWG);
                WG_SAIS.Put("FILIALE", strFiliale);
                WG_SAIS.Put("SAISON", strInSaison);
                WG_SAIS.Put("PREISLAGE", strPreislage);
                WG_SAIS.Put("LIEFERANT", strLieferant);
                WG_SAIS.Put("FARBE", strFarbe);
                WG_SAIS.Put("FUERSAIS", strSaison);
            }
            else WG_SAIS.HISLock();
            WG_SAIS.AddWert("EINGANG", iAnzahl);
            WG_SAIS.AddWert("EING_VK", iAnzahl * dVK1);
            // Only the purchase-price sums are multiplied by 10 in this helper; EING_VK above is
            // not.
            WG_SAIS.AddWert("EING_EKB", iAnzahl * dEKbrutto * 10.0);
            WG_SAIS.AddWert("EING_EKN", iAnzahl * dEKnetto * 10.0);
            WG_SAIS.unlock();
        }

        /// <summary>
        /// Adds sales figures to WG_SAIS for the same seven-part key. All amounts are added
        /// unscaled, and REGVERK grows only when actual and target price are exactly equal.
        /// </summary>
        private static void MonBuch_WG_SAIS_UmsSpeich(ref DBDatei WG_SAIS, string strWG, string strFiliale, string strInSaison, string strPreislage, string strLieferant, string strFarbe, string strSaison, int iAnzahl, [Optional][DefaultParameterValue(0.0)] double dEKbrutto, [Optional][DefaultParameterValue(0.0)] double dEKnetto, [Optional][DefaultParameterValue(0.0)] double dVKist, [Optional][DefaultParameterValue(0.0)] double dVKsoll)
        {
            if (WG_SAIS.HISSeek(strWG + strFiliale + strInSaison + strPreislage + strLieferant + strFarbe + strSaison) != DBCode.__r4success)
            {
                WG_SAIS.NeuAppend();
                WG_SAIS.HISLock();
                WG_SAIS.Put("NUMMER", strWG);
                WG_SAIS.Put("FILIALE", strFiliale);
                WG_SAIS.Put("SAISON", strInSaison);
                WG_SAIS.Put("PREISLAGE", strPreislage);
                WG_SAIS.Put("LIEFERANT", strLieferant);
                WG_SAIS.Put("FARBE", strFarbe);
                WG_SAIS.Put("FUERSAIS", strSaison);
            }
            else WG_SAIS.HISLock();
            WG_SAIS.AddWert("VERKAUF", iAnzahl);
            if (dVKist == dVKsoll) WG_SAIS.AddWert("REGVERK", iAnzahl);
            WG_SAIS.AddWert("UMSATZ", iAnzahl * dVKist);
            WG_SAIS.AddWert("SOLL_UMS", iAnzahl * dVKsoll);
            WG_SAIS.AddWert("VERK_EKB", iAnzahl * dEKbrutto);
            WG_SAIS.AddWert("VERK_EKN", iAnzahl * dEKnetto);
            WG_SAIS.unlock();
        }

        // Inc_Sonder
        public static int aendereFilialNr(string strAlteFilialNr, string strNeueFilialNr, [Optional][DefaultParameterValue(true)] bool bExclusive, [Optional][DefaultParameterValue(true)] bool bPack)
        {
            // Forwards to the full overload with cash-register renumbering off and empty register
            // numbers, so only branch numbers are rewritten.
            return aendereFilialNr(strAlteFilialNr, strNeueFilialNr, bExclusive, bPack, false, "", "");
        }

        /// <summary>
        /// Renumbers a branch in every .dbf table of the data directory and, when bKassenNrAendern
        /// is set, a cash register too. Returns -1 if the old branch is missing, -2 if the new
        /// branch already exists, -3 and -4 for the same checks on registers, otherwise 0 after the
        /// full run. bExclusive decides whether each table is opened exclusively, which also
        /// controls reindexing.
        /// </summary>
        public static int aendereFilialNr(string strAlteFilialNr, string strNeueFilialNr, [Optional][DefaultParameterValue(true)] bool bExclusive, [Optional][DefaultParameterValue(true)] bool bPack, [Optional][DefaultParameterValue(false)] bool bKassenNrAendern, [Optional][DefaultParameterValue("")] string strAlteKassenNr, [Optional][DefaultParameterValue("")] string strNeueKassenNr)
        {
            using (DBDatei ddbf = new DBDatei())
            {
                // If FILIALEN cannot be opened or selected, only a message is shown and the run
                // goes on without the two existence checks.
                if (ddbf.OpenDatei("FILIALEN", bExclusive ? DBDatei.EXCLUSIVE : DBDatei.SHARED) == DBCode.__r4success && ddbf.select("FILIALEN") == DBCode.__r4success)
                {
                    // The old number must exist in FILIALEN and the new one must not, so two
                    // branches never end up sharing a number.
                    if (ddbf.HISSeek(strAlteFilialNr) != DBCode.__r4success)
                    {
                        MessageBox.Show(string.Format("Die alte Filiale {0} existiert nicht! Funktion wird abgebrochen!", strAlteFilialNr));
                        return -1;
                    }

                    if (ddbf.HISSeek(strNeueFilialNr) == DBCode.__r4success)
                    {
                        MessageBox.Show(string.Format("Die neue Filiale {0} ist schon vorhanden! Funktion wird abgebrochen!", strNeueFilialNr));
                        return -2;
                    }
                }
                else MessageBox.Show("Die Datei \"FILIALEN.DBF\" kann nicht bearbeitet werden!");
            }
            // The register checks run only when registers are renumbered, against FILSTAT in the
            // same way as the branch checks.
            if (bKassenNrAendern)
            {
                using (DBDatei ddbf = new DBDatei())
                {
                    if (ddbf.OpenDatei("FILSTAT", bExclusive ? DBDatei.EXCLUSIVE : DBDatei.SHARED) == DBCode.__r4success && ddbf.select("FILSTAT") == DBCode.__r4success)
                    {
                        if (ddbf.HISSeek(strAlteKassenNr) != DBCode.__r4success)
                        {
                            MessageBox.Show(string.Format("Die alte Kasse {0} existiert nicht! Funktion wird abgebrochen!", strAlteKassenNr));
                            return -3;
                        }

                        if (ddbf.HISSeek(strNeueKassenNr) == DBCode.__r4success)
                        {
                            MessageBox.Show(string.Format("Die neue Kasse {0} ist schon vorhanden! Funktion wird abgebrochen!", strNeueKassenNr));
                            return -4;
                        }
                    }
                    else MessageBox.Show("Die Datei \"FILSTAT.DBF\" kann nicht bearbeitet werden!");
                }
            }
            // Candidate field names that may hold a branch number; per table only those actually
            // present are used.
            List<string> li = new List<string>();
            string fn = "";
            // RetGoto ends the field loop for the current record once a register number has been
            // written into a FILIALE field.
            bool RetGoto = false;
            // ret is never changed, so a run that passes the checks returns 0.
            int ret = 0;
            li.Add("ABFILIALE");
            li.Add("ALT_FIL1");
            li.Add("ALT_FIL2");
            li.Add("ANFIL");
            li.Add("ANFILIALE");
            li.Add("ANFIL_ORG");
            li.Add("BESTANDFIL");
            li.Add("EINGFIL");
            li.Add("FIL2");
            li.Add("FIL3");
            li.Add("FIL4");
            li.Add("FIL4");
            li.Add("FIL5");
            li.Add("FIL6");
            li.Add("FIL7");
            li.Add("FIL8");
            li.Add("FILIALE");
            li.Add("FILIALEN");
            li.Add("FUER_FIL");
            li.Add("LAGER");
            li.Add("LAGER_FIL");
            li.Add("LAGR_FIL");
            li.Add("LIEFFIL");
            li.Add("NACHFIL");
            li.Add("RESFIL");
            li.Add("RUECKFIL");
            li.Add("UML_FIL");
            li.Add("VERKFIL");
            li.Add("VONFIL");
            li.Add("VONFILIALE");
            li.Add("VONFIL_ORG");
            li.Add("VOR_FIL");
            li.Add("WV_FIL");
            // Register fields join the list only when registers are renumbered; otherwise they are
            // never read.
            if (bKassenNrAendern)
            {
                li.Add("C_KASSE");
                li.Add("KASSE");
                li.Add("V_KASSE");
            }
            // Only the top level of the data directory is scanned; subfolders are left untouched.
            string[] DBFListe = Directory.GetFiles(DBCode.GetDBF(), "*.dbf", SearchOption.TopDirectoryOnly);
            int ifcount = DBFListe.Length;
            HISForm.Tools.AI_WaitForm waitMsg = new HISForm.Tools.AI_WaitForm();
            waitMsg.NoEscape = true;
            waitMsg.Text = string.Format("FilialNr ändern");
            waitMsg.m_ProgressBar.Style = ProgressBarStyle.Continuous;
            waitMsg.m_LbText.Text = "";
            waitMsg.Show();
            // ddbf2 is replaced by a fresh handle for every table and disposed at the end of each
            // iteration.
            DBDatei ddbf2 = new DBDatei();
            for (int ic = 0; ic < DBFListe.Length; ic++)
            {
                // The upper-case bare file name is used both to open the table and for the name
                // comparisons below.
                fn = Path.GetFileNameWithoutExtension(DBFListe[ic]).ToUpper();
                // The counter starts at 0, so the first of 120 tables shows as "Datei 0/120".
                waitMsg.m_LbText.Text = string.Format("Datei {0}/{1}: {2}", ic, ifcount, fn);
                waitMsg.m_ProgressBar.Value = waitMsg.m_ProgressBar.Minimum;
                waitMsg.Refresh();
                bool bGeaendert = false;
                // In exclusive mode these three tables are left out; in shared mode they are
                // processed like the rest.
                if (bExclusive && (fn == "BENULOCK" || fn == "LANG049" || fn == "DICTIO"))
                {
                }
                else
                {
                    List<string> felder = new List<string>();
                    ddbf2 = new DBDatei();
                    // The third argument is true only for shared opens, and only then is a
                    // separate select needed.
                    if (ddbf2.OpenDatei(fn, bExclusive ? DBDatei.EXCLUSIVE : DBDatei.SHARED, bExclusive ? false : true) == DBCode.__r4success)
                    {
                        if (bExclusive || ddbf2.select() == DBCode.__r4success)
                        {
                            int iaccount = ddbf2.recCount();
                            // Progress step from integer division: 12000 records give 12000 / 5000
                            // * 10 = 20, so the bar moves every 20th record; under 5000 records
                            // the result is 0 and Max raises it to 1.
                            int iAkstep = Math.Max(1, iaccount / 5000 * 10);
                            int ia = 0;
                            waitMsg.setRange(ia, iaccount, 1);
                            waitMsg.m_ProgressBar.Value = waitMsg.m_ProgressBar.Minimum;
                            // A field counts as present only when GetFeldPos returns a position
                            // above 0; an exception is treated as absent.
                            foreach (string tmpfeld in li)
                            {
                                try
                                {
                                    if (ddbf2.GetFeldPos(tmpfeld) > 0)
                                    {
                                        felder.Add(tmpfeld);
                                    }
                                }
                                catch
                                {
                                }
                            }
                            // NUMMER is the branch number field of FILIALEN itself and is added
                            // only there, so the master record is renumbered too.
                            if (fn == "FILIALEN")
                            {
                                felder.Add("NUMMER");
                            }
                            // Tables without any relevant field are closed and disposed here, and
                            // the loop moves on to the next table.
                            if (felder.Count < 1)
                            {
                                ddbf2.close();
                                ddbf2.Dispose();
                                continue;
                            }
                            // A deleted first record is stepped over once before the scan starts.
                            ddbf2.top();
                            if (ddbf2.deleted())
                            {
                                ddbf2.HISSkip();
                            }
                            while (!ddbf2.eof())
                            {
                                ia++;
                                // The bar is updated on the first record, on every record of small
                                // tables under 1000, and otherwise on each iAkstep-th record.
                                if (ia == 1 || iaccount < 1000 || ia % iAkstep == 0)
                                {
                                    waitMsg.m_ProgressBar.Value = ia;
                                }
                                RetGoto = false;
                                foreach (string tmpfeld2 in felder)
                                {
                                    // In BELEGB and these FIL_ tables the FILIALE field is
                                    // compared with register numbers, not branch numbers, so it is
                                    // changed only when registers are renumbered.
                                    if (tmpfeld2 == "FILIALE" && (fn == "BELEGB" || fn == "FIL_ABSC" || fn == "FIL_ABSC" || fn == "FIL_EINL" || fn == "FIL_ENTN" || fn == "FIL_FTXT" || fn == "FIL_KART" || fn == "FIL_KONT" || fn == "FIL_WAEH"))
                                    {
                                        if (bKassenNrAendern && ddbf2.GetTrim(tmpfeld2) == strAlteKassenNr)
                                        {
                                            bGeaendert = true;
                                            // bGeaendert is set as soon as a value matches, even
                                            // if the lock fails and nothing is written.
                                            if (ddbf2.HISLock())
                                            {
                                                ddbf2.Put(tmpfeld2, strNeueKassenNr);
                                                ddbf2.unlock();
                                                RetGoto = true;
                                            }
                                        }
                                    }
                                    else if (tmpfeld2 == "C_KASSE" || tmpfeld2 == "KASSE" || tmpfeld2 == "V_KASSE")
                                    {
                                        if (bKassenNrAendern && ddbf2.GetTrim(tmpfeld2) == strAlteKassenNr)
                                        {
                                            bGeaendert = true;
                                            if (ddbf2.HISLock())
                                            {
                                                ddbf2.Put(tmpfeld2, strNeueKassenNr);
                                                ddbf2.unlock();
                                            }
                                        }
                                    }
                                    else if (ddbf2.GetTrim(tmpfeld2) == strAlteFilialNr)
                                    {
                                        bGeaendert = true;
                                        if (ddbf2.HISLock())
                                        {
                                            ddbf2.Put(tmpfeld2, strNeueFilialNr);
                                            ddbf2.unlock();
                                        }
                                    }
                                    if (RetGoto)
                                    {
                                        break;
                                    }
                                }
                                ddbf2.HISSkip();
                            }
                            // The table is flushed only when at least one value matched.
                            if (bGeaendert)
                            {
                                ddbf2.flush();
                            }
                            ddbf2.close();
                            // Reindexing needs the exclusive open, so a shared run changes records
                            // without rebuilding indexes.
                            if (bGeaendert & bExclusive)
                            {
                                reindexDatei(fn, false);
                            }
                        }
                    }
                    // Disposes the handle of tables that were opened and processed as well as
                    // those that failed to open.
                    if (ddbf2 != null)
                    {
                        ddbf2.Dispose();
                    }
                }
            }
            // The wait form is closed only after the last table, then the user gets a completion
            // message.
            waitMsg.Close();
            waitMsg.Dispose();
            MessageBox.Show("Funktion \"FilialNr ändern\" beendet!");
            return ret;
        }

        /// <summary>
        /// Removes the branches in listFilialen from every .dbf table: records referring to them
        /// are deleted, cleared or redirected depending on table and field. Returns -1 if FILSTAT
        /// is not valid, otherwise 0 after all passes.
        /// </summary>
        public static int loescheFilialen(List<string> listFilialen)
        {
            List<string> li = new List<string>();
            // Both flags stay true, so tables are opened exclusively where possible and packed
            // when they changed.
            bool Loeschen = true;
            bool Packen = true;
            List<string> kassenNrn = new List<string>();
            // Collects the distinct, non-empty register numbers of the branches being removed;
            // they are needed later to delete register-based records.
            using (DBDatei filstat = new DBDatei("FILSTAT"))
            {
                if (filstat.isValid())
                {
                    filstat.select();
                    filstat.HISTop();
                    while (!filstat.eof())
                    {
                        // FILIALE is read with GetStr here, whereas most other comparisons use
                        // GetTrim.
                        if (listFilialen.Contains(filstat.GetStr("FILIALE")))
                        {
                            if (filstat.GetTrim("KASSE") != string.Empty
                                && !kassenNrn.Contains(filstat.GetTrim("KASSE")))
                            {
                                kassenNrn.Add(filstat.GetTrim("KASSE"));
                            }
                        }
                        filstat.HISSkip();
                    }
                }
                else
                {
                    return -1;
                }
            }
            string fn = "";
            string[] datbanken;
            // Same candidate list as for renumbering, with C_KASSE always included.
            li.Add("ABFILIALE");
            li.Add("ALT_FIL1");
            li.Add("ALT_FIL2");
            li.Add("ANFIL");
            li.Add("ANFILIALE");
            li.Add("ANFIL_ORG");
            li.Add("BESTANDFIL");
            li.Add("C_KASSE");
            li.Add("EINGFIL");
            li.Add("FIL2");
            li.Add("FIL3");
            li.Add("FIL4");
            li.Add("FIL4");
            li.Add("FIL5");
            li.Add("FIL6");
            li.Add("FIL7");
            li.Add("FIL8");
            li.Add("FILIALE");
            li.Add("FILIALEN");
            li.Add("FUER_FIL");
            li.Add("LAGER");
            li.Add("LAGER_FIL");
            li.Add("LAGR_FIL");
            li.Add("LIEFFIL");
            li.Add("NACHFIL");
            li.Add("RESFIL");
            li.Add("RUECKFIL");
            li.Add("UML_FIL");
            li.Add("VERKFIL");
            li.Add("VONFIL");
            li.Add("VONFILIALE");
            li.Add("VONFIL_ORG");
            li.Add("VOR_FIL");
            li.Add("WV_FIL");

            datbanken = Directory.GetFiles(DBCode.GetDBF(), "*.dbf", SearchOption.TopDirectoryOnly);
            int ifcount = datbanken.Length;

            // Moves FILIALEN to the end so the branch master is handled after all dependent
            // tables. Example: A, FILIALEN, B, C becomes A, B, C, FILIALEN, since every later
            // entry shifts one slot left and the last slot receives the remembered path.
            for (int ic = 0; ic < datbanken.Length; ic++)
            {
                if (fn == string.Empty)
                {
                    if (Path.GetFileNameWithoutExtension(datbanken[ic]).ToUpper() == "FILIALEN")
                    {
                        fn = datbanken[ic];
                        datbanken[ic] = datbanken[ic + 1];
                    }
                }
                else
                {
                    if (ic == datbanken.Length - 1)
                    {
                        datbanken[ic] = fn;
                    }
                    else
                    {
                        datbanken[ic] = datbanken[ic + 1];
                    }
                }
            }
            HISForm.Tools.AI_WaitForm waitMsg = default(HISForm.Tools.AI_WaitForm);
            waitMsg = new HISForm.Tools.AI_WaitForm(null, true, false);
            waitMsg.Text = string.Format("Filialen löschen");

            waitMsg.MeldText = "";
            waitMsg.Show();
            DBDatei ddbf2 = new DBDatei();
            for (int ic = 0; ic < datbanken.Length; ic++)
            {
                // The wait form is reset for every table so its step counter restarts.
                waitMsg.reset();
                fn = Path.GetFileNameWithoutExtension(datbanken[ic]).ToUpper();
                waitMsg.MeldText = string.Format("Datei {0}/{1}: {2}", ic, ifcount, fn);
                waitMsg.Refresh();
                bool bGeaendert = false;
                // && binds before ||, so LANG049 and DICTIO are skipped regardless of Loeschen;
                // since Loeschen is true, BENULOCK is skipped as well.
                if (Loeschen
                    && fn == "BENULOCK" || fn == "LANG049" || fn == "DICTIO")
                {
                    continue;
                }
                // The WLIM tables are excluded from this pass entirely.
                if (fn == "WLIMGR" || fn == "WLIMPLAN" ||
                    fn == "WLIMUMS" || fn == "WLIMALT" || fn == "WLIMIT")
                {
                    continue;
                }
                List<string> felder = new List<string>();
                ddbf2 = new DBDatei();
                bool dbOk = false;
                bool dbExklusiv = false;
                // An exception from the exclusive open falls back to a shared open and select;
                // dbExklusiv then stays false, so that table is neither packed nor reindexed.
                try
                {
                    if (ddbf2.OpenDatei(fn, Loeschen ? DBDatei.EXCLUSIVE : DBDatei.SHARED, Loeschen ? false : true) == DBCode.__r4success)
                    {
                        if (Loeschen || ddbf2.select() == DBCode.__r4success)
                        {
                            dbOk = true;
                            dbExklusiv = Loeschen;
                        }
                    }
                }
                catch (Exception)
                {
                    try
                    {
                        if (ddbf2.OpenDatei(fn, DBDatei.SHARED, true) == DBCode.__r4success
                            && ddbf2.select() == DBCode.__r4success)
                        {
                            dbOk = true;
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                if (dbOk)
                {
                    // The wait form maximum is the record count, advanced once per record by
                    // stepIt.
                    waitMsg.Maximum = ddbf2.recCount();
                    foreach (string tmpfeld in li)
                    {
                        try
                        {
                            if (ddbf2.GetFeldPos(tmpfeld) > 0)
                            {
                                felder.Add(tmpfeld);
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                    if (fn == "FILIALEN")
                    {
                        felder.Add("NUMMER");
                    }
                    if (felder.Count < 1)
                    {
                        ddbf2.close();
                        ddbf2.Dispose();
                        continue;
                    }
                    ddbf2.top();
                    if (ddbf2.deleted())
                        ddbf2.HISSkip();
                    while (!ddbf2.eof())
                    {
                        waitMsg.stepIt();
                        bool RetGoto = false;
                        foreach (string tmpfeld in felder)
                        {
                            // In BELEGB and the FIL_ tables FILIALE holds register numbers, as
                            // does C_KASSE in tables whose names end in SAMM; a record matching a
                            // collected register is deleted and its remaining fields are skipped.
                            if (tmpfeld == "FILIALE" && (fn == "BELEGB" || fn == "FIL_ABSC" || fn == "FIL_ABSC"
                                                         || fn == "FIL_EINL" || fn == "FIL_ENTN" || fn == "FIL_FTXT"
                                                         || fn == "FIL_KART" || fn == "FIL_KONT" || fn == "FIL_WAEH")
                                || tmpfeld == "C_KASSE" && fn.EndsWith("SAMM"))
                            {
                                if (kassenNrn.Contains(ddbf2.GetTrim(tmpfeld)))
                                {
                                    bGeaendert = true;
                                    if (ddbf2.HISLock())
                                    {
                                        ddbf2.LoeschSatz();
                                        ddbf2.unlock();
                                        RetGoto = true;
                                    }
                                }
                            }
                            else if (tmpfeld == "FILIALEN" && fn == "BENUTZER")
                            {
                                string tmp = ddbf2.GetTrim(tmpfeld);
                                if (tmp != string.Empty)
                                {
                                    foreach (string fl in listFilialen)
                                    {
                                        if (tmp.IndexOf(fl) >= 0)
                                        {
                                            tmp = string.Join(",", Array.FindAll(tmp.Split(','), s => s.Trim() != fl));
                                        }
                                    }
                                    // Every non-empty list is written back and marks the table
                                    // changed, even when no entry was removed.
                                    bGeaendert = true;
                                    if (ddbf2.HISLock())
                                    {
                                        ddbf2.Put(tmpfeld, tmp);
                                        ddbf2.unlock();
                                    }
                                }
                            }
                            else if (listFilialen.Contains(ddbf2.GetTrim(tmpfeld)))
                            {
                                bGeaendert = true;
                                if (ddbf2.HISLock())
                                {
                                    // These combinations only lose the reference: the field is
                                    // blanked. In PERSONAL and ARTIKEL any matching field is
                                    // blanked, whatever its name.
                                    if (tmpfeld == "ALT_FIL1" && (fn == "FILSTAT" || fn == "VERKFEHL")
                                        || tmpfeld == "ALT_FIL2" && (fn == "FILSTAT" || fn == "VERKFEHL")
                                        || tmpfeld == "RUECKFIL" && fn == "RCKNAHME"
                                        || tmpfeld == "LAGER_FIL" && fn == "FILIALEN"
                                        || tmpfeld == "FILIALE" && (fn == "VSP_BEST" || fn == "ISHOP")
                                        || fn == "PERSONAL" || fn == "ARTIKEL")
                                    {
                                        ddbf2.Put(tmpfeld, "");
                                        // When ALT_FIL1 is blanked and ALT_FIL2 holds a value,
                                        // that value moves up: ALT_FIL1 05 (removed) and ALT_FIL2
                                        // 07 become ALT_FIL1 07 and ALT_FIL2 empty.
                                        if (tmpfeld == "ALT_FIL1" && (fn == "FILSTAT" || fn == "VERKFEHL") && ddbf2.GetTrim("ALT_FIL2") != string.Empty)
                                        {
                                            ddbf2.Put(tmpfeld, ddbf2.GetStr("ALT_FIL2"));
                                            ddbf2.Put("ALT_FIL2", "");
                                        }
                                    }
                                    else if ((tmpfeld == "EINGFIL" && (fn == "GUTSBUCH" || fn == "GUTSCHN" || fn == "GUTSSAMM"))
                                             || (tmpfeld == "RUECKFIL" && (fn == "AUSWBUCH" || fn == "AUSWSAMM" || fn == "KDAUSW"))
                                             || (tmpfeld == "VONFIL" && fn == "ART_EING"))
                                    {
                                        // These references are redirected to the branch held in
                                        // the record's own FILIALE field.
                                        ddbf2.Put(tmpfeld, ddbf2.GetStr("FILIALE"));
                                    }
                                    else
                                    {
                                        // Any other matching reference removes the whole record,
                                        // and the remaining fields of this record are not checked.
                                        ddbf2.LoeschSatz();
                                        RetGoto = true;
                                    }
                                    ddbf2.unlock();
                                }
                            }
                            if (RetGoto)
                            {
                                break;
                            }
                        }
                        ddbf2.HISSkip();
                    }
                    // Deleted records are packed out before flushing and closing, and this happens
                    // only when something changed in a file that is open exclusively.
                    if (bGeaendert && Packen && dbExklusiv)
                    {
                        ddbf2.pack();
                    }
                    if (bGeaendert)
                    {
                        ddbf2.flush();
                    }
                    ddbf2.close();
                    if (bGeaendert && Loeschen && dbExklusiv)
                    {
                        reindexDatei(fn, false);
                    }
                    // Waits one second after each opened table, so the run takes at least one
                    // second per processed table.
                    System.Threading.Thread.Sleep(1000);
                }
                if (ddbf2 != null)
                {
                    ddbf2.Dispose();
                }
            }

            // Follow-up cleanups run after all tables and share the wait form;
            // bereinigeReferenzen_Firmen gets false where the others get Loeschen.
            bereinigeReferenzen_Dispo(ref waitMsg, Loeschen);
            bereinigeReferenzen_Filialgruppen(ref waitMsg, Loeschen);
            bereinigeReferenzen_Firmen(ref waitMsg, false);
            bereinigeReferenzen_Rekla(ref waitMsg, Loeschen);
            bereinigeReferenzen_Stapel(ref waitMsg, Loeschen);
            bereinigeReferenzen_Versand(ref waitMsg, Loeschen);
            bereinigeReferenzen_WV(ref waitMsg, Loeschen);
            bereinigeReferenzen_VERKAUF(ref waitMsg, Loeschen, Packen);
            bereinigeReferenzen_RCKNAHME(ref waitMsg, Loeschen, Packen);
            bereinigeReferenzen_ARTBESTP(ref waitMsg, Loeschen, Packen);
            bereinigeReferenzen_ZAHLSAMM(ref waitMsg, Loeschen, Packen);
            bereinigeReferenzen_ABSCHLUS(ref waitMsg, Loeschen, Packen);
            waitMsg.Close();
            waitMsg.Dispose();
            MessageBox.Show("Funktion \"Filialen löschen\" beendet!");
            // Reached after all passes; the only other return value is -1 from the FILSTAT check.
            return 0;
        }

    }
}
