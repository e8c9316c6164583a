/*
 * Builds the stock and delivery data of one article for a shop export, and writes the finished
 * export file. getExportData_BlockFilialbestand sets a branch's value in slistBestandsFilialen to
 * false when the branch's relevant date is recent, and getExportData_Bestand_Dispo reads those
 * values: for a branch set to false it copies no quantities. getExportData_Bestand_Dispo sums
 * per-size stock and iMode 1 deliveries into arrays the caller owns. When m_Einstellungen asks for
 * it, it then zeroes sizes below the minimums and drops branches, deliveries or the whole article.
 * The two date helpers turn a decade or day, a month and a year into a YYYYMMDD string or a
 * DateTime, giving an empty string or MinValue on failure. SchreibeXMLExport sorts the articles,
 * writes XML or JSON, optionally zips the file and always calls BackupXML.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using System.Linq;

using TaldeVik;
using MiroRo;
using MidaVik;

using Newtonsoft.Json;

namespace VelnoVan
{
    public partial class AI_IShopExport : AI_Modell
    {
        /// <summary>
        /// getExportData_Bestand_Dispo
        /// </summary>
        private bool getExportData_Bestand_Dispo(SortedList<string, bool> slistBestandsFilialen,
                                                 MiroRo.Artikel.AI_Artikel Artikel,
                                                 uint uiGrVon,
                                                 uint uiGrBis,
                                                 int iMaxGroesse,
                                                 bool bAnwenderRundS,
                                                 bool bAnwenderMeltatro,
                                                 string strMandant,
                                                 ref int[] viGesamtBestand,
                                                 ref SortedList<string, int[]> slistBestandDetail,
                                                 ref int[] viGesamtDispo,
                                                 ref List<MiroRo.Disposition.DIS_Disposition.SDIS_Disposition> listDispoDetail,
                                                 ref string strDispodatum_first,
                                                 ref string strDispodatum_last)
        {
            // Becomes false only when no branch is configured or the article's stock sum misses
            // iExportMinBestandArtikel.
            bool Erfolg = true;

            // The loop runs to iMaxGroesse, so the caller's arrays must be at least that long.
            for (uint i = 0; i < iMaxGroesse; i++)
            {
                viGesamtBestand[i] = 0;
            }
            // A null detail list is created, so the caller may pass null. An existing list is
            // cleared, so entries from an earlier article do not carry over.
            if (slistBestandDetail == null)
            {
                slistBestandDetail = new SortedList<string, int[]>();
            }
            else
            {
                slistBestandDetail.Clear();
            }

            // The delivery totals are reset the same way, so viGesamtDispo also needs at least
            // iMaxGroesse slots.
            for (uint i = 0; i < iMaxGroesse; i++)
            {
                viGesamtDispo[i] = 0;
            }
            // A null delivery list is created, and an existing one is emptied before this
            // article's deliveries are added.
            if (listDispoDetail == null)
            {
                listDispoDetail = new List<MiroRo.Disposition.DIS_Disposition.SDIS_Disposition>();
            }
            else
            {
                listDispoDetail.Clear();
            }
            // Reset here, so an article without a readable delivery date exports empty strings.
            strDispodatum_first = "";
            strDispodatum_last = "";

            // With no branches configured, no stock or deliveries are read, and the method returns
            // false with zeroed totals.
            if (slistBestandsFilialen.Count > 0)
            {
                #region Bestand

                SortedList<string, int[]> slistBestand = new SortedList<string, int[]>();

                // The returned list is replaced rather than filled, so the list created above is
                // discarded.
                slistBestand = Artikel.getVirtuellBestAll(new List<string>(slistBestandsFilialen.Keys).ToArray(), false, bAnwenderRundS);

                // Branches that getVirtuellBestAll returns no entry for get no detail row and add
                // nothing to the totals.
                foreach(string strFiliale in slistBestandsFilialen.Keys)
                {
                    // Sizes are numbered from 1 but stored from index 0, so size j lives at j - 1.
                    // With uiGrVon 2 and uiGrBis 4, indices 1 to 3 are read.
                    int iSummeFiliale = 0;

                    if (slistBestand.ContainsKey(strFiliale))
                    {
                        // For a branch set to false, for example by
                        // getExportData_BlockFilialbestand, the sum stays 0. Such a branch is then
                        // kept only when bNurFilialenMitBestand is off.
                        if (slistBestandsFilialen[strFiliale])
                        {
                            for (uint j = uiGrVon; j <= uiGrBis; j++)
                            {
                                // Negative per-size stock counts toward the branch sum only when
                                // the user is not Meltatro and bExportBestandSummeMinus is set.
                                // Otherwise, for example, sizes with stock 3, -2 and 4 sum to 7
                                // rather than 5.
                                if (slistBestand[strFiliale][j - 1] >= 0 || !bAnwenderMeltatro && m_Einstellungen.bExportBestandSummeMinus)
                                {
                                    iSummeFiliale += slistBestand[strFiliale][j - 1];
                                }
                            }
                        }

                        // A branch is kept in the detail list when it has positive stock or when
                        // empty branches are allowed. A blocked branch (value false) still gets an
                        // all-zero row in the latter case, because its quantities are never
                        // copied.
                        if (iSummeFiliale > 0 || !m_Einstellungen.bNurFilialenMitBestand)
                        {
                            if (!slistBestandDetail.ContainsKey(strFiliale))
                            {
                                // The detail row has iMaxGroesse slots. Only sizes uiGrVon to
                                // uiGrBis are filled, and the rest stay 0.
                                slistBestandDetail.Add(strFiliale, new int[iMaxGroesse]);
                                if (slistBestandsFilialen[strFiliale])
                                {
                                    for (uint j = uiGrVon; j <= uiGrBis; j++)
                                    {
                                        slistBestandDetail[strFiliale][j - 1] = slistBestand[strFiliale][j - 1];
                                        // The totals get every per-size value of a kept branch,
                                        // negative ones included. For sizes with 3 and -2, the
                                        // branch sum may count only 3, but the totals receive both
                                        // 3 and -2.
                                        viGesamtBestand[j - 1] += slistBestand[strFiliale][j - 1];
                                    }
                                }
                            }
                        }
                        else
                        {
                            slistBestand.Remove(strFiliale);
                        }
                    }
                }

                #endregion

                #region Dispo

                // The using block disposes the DIS_Disposition once the dates and deliveries have
                // been read.
                using (MiroRo.Disposition.DIS_Disposition DD = new MiroRo.Disposition.DIS_Disposition(Artikel))
                {
                    if (DD != null)
                    {
                        string strDiscdat;
                        string strDekade;
                        string strMonat;
                        string strJahr;

                        // The bool argument selects the first (true) or last (false) delivery
                        // date. When none is found, the date stays an empty string.
                        if (DD.getFirstLastDispoTermin(out strDiscdat, out strDekade, out strMonat, out strJahr, true, strMandant))
                        {
                            // The helper returns an empty string when the parts do not convert, so
                            // a found date can still export as empty.
                            strDispodatum_first = getExportData_Bestand_Dispo_DispoDatumYYYYMMDD(strDekade, strMonat, strJahr);
                        }
                        else
                        {
                            strDispodatum_first = "";
                        }

                        if (DD.getFirstLastDispoTermin(out strDiscdat, out strDekade, out strMonat, out strJahr, false, strMandant))
                        {
                            strDispodatum_last = getExportData_Bestand_Dispo_DispoDatumYYYYMMDD(strDekade, strMonat, strJahr);
                        }
                        else
                        {
                            strDispodatum_last = "";
                        }
                    }

                    // The deliveries of strMandant. An empty array leaves the delivery totals at
                    // 0.
                    MiroRo.Disposition.DIS_Disposition.SDIS_Disposition[] slistDispo = DD.getDispoArray(strMandant);

                    if (slistDispo.Length > 0)
                    {
                        foreach (MiroRo.Disposition.DIS_Disposition.SDIS_Disposition SDisp in slistDispo)
                        {
                            // Only deliveries with iMode 1 are exported and summed.
                            if (SDisp.iMode == 1)
                            {
                                // The day limit applies only when iDispoMaxTage is above 0. With 0
                                // or less, every iMode 1 delivery is kept, even one whose date
                                // does not parse.
                                if (m_Einstellungen.iDispoMaxTage > 0)
                                {
                                    DateTime dtDispoDatum = getExportData_Bestand_Dispo_DispoDatumDate(SDisp.strDekade, SDisp.strMonat, SDisp.strJahr);

                                    // An unparsable delivery date makes the converter return
                                    // MinValue, and such a delivery is skipped only when a day
                                    // limit is active.
                                    if (dtDispoDatum == DateTime.MinValue)
                                    {
                                        continue;
                                    }

                                    // Deliveries whose date lies more than iDispoMaxTage days
                                    // after the export start are skipped. Only whole days count,
                                    // so with a limit of 30 a delivery 30 days and 23 hours away
                                    // is still kept.
                                    if ((dtDispoDatum - m_dtTimeStampStart).Days > m_Einstellungen.iDispoMaxTage)
                                    {
                                        continue;
                                    }
                                }

                                // The delivery is stored as it is. Its vVerfuegBest array may
                                // later be zeroed by the Min. Bestand step, and the caller sees
                                // those changes.
                                listDispoDetail.Add(SDisp);
                                // viGesamtDispo needs room for uiGrVon - 1 + vVerfuegBest.Length
                                // entries, because the loop follows the delivery's own length
                                // rather than uiGrBis.
                                for (int j = 0; j < SDisp.vVerfuegBest.Length; j++)
                                {
                                    // Delivery quantities are stored from the first exported size
                                    // on, so index j maps to size uiGrVon + j and array slot
                                    // uiGrVon - 1 + j. With uiGrVon 3, vVerfuegBest[0] adds to
                                    // viGesamtDispo[2].
                                    viGesamtDispo[uiGrVon - 1 + j] += SDisp.vVerfuegBest[j];
                                }
                            }
                        }
                    }
                }

                #endregion

                #region Min. Bestand

                // Without bNurArtikelMitBestand the data is returned unfiltered, and the method
                // returns true whenever at least one branch was given.
                if (m_Einstellungen.bNurArtikelMitBestand)
                {
                    int iBestandsSumme = 0;

                    for (uint j = uiGrVon; j <= uiGrBis; j++)
                    {
                        // Each size is judged on its own. For example, with stock 2, deliveries 1
                        // and a minimum of 3, the size passes when deliveries count and is zeroed
                        // when they do not.
                        int iSummeGroesse = 0;

                        // This rule ignores the Meltatro user flag, unlike the branch sum above.
                        if (viGesamtBestand[j - 1] >= 0 || m_Einstellungen.bExportBestandSummeMinus)
                        {
                            iSummeGroesse += viGesamtBestand[j - 1];
                        }
                        if (m_Einstellungen.bVorhandeneDispoBeruecksichtigen)
                        {
                            if (viGesamtDispo[j - 1] >= 0 || m_Einstellungen.bExportBestandSummeMinus)
                            {
                                iSummeGroesse += viGesamtDispo[j - 1];
                            }
                        }

                        // A size whose stock (plus deliveries, if counted) stays below
                        // iExportMinBestandGroesse is zeroed in the totals, in every branch's
                        // detail and in every kept delivery. Only sizes that pass add to the
                        // article sum.
                        if (iSummeGroesse >= m_Einstellungen.iExportMinBestandGroesse)
                        {
                            iBestandsSumme += iSummeGroesse;
                        }
                        else
                        {
                            // Only the size's slot is cleared, in every structure that feeds the
                            // export, so the exported totals and details stay consistent.
                            viGesamtBestand[j - 1] = 0;
                            foreach (string strFil in slistBestandsFilialen.Keys)
                            {
                                if (slistBestandDetail.ContainsKey(strFil))
                                {
                                    slistBestandDetail[strFil][j - 1] = 0;
                                }
                            }

                            if (m_Einstellungen.bVorhandeneDispoBeruecksichtigen)
                            {
                                viGesamtDispo[j - 1] = 0;
                                for (int k = 0; k < listDispoDetail.Count; k++)
                                {
                                    // Delivery arrays are indexed relative to uiGrVon and may be
                                    // shorter than the size range, so only existing entries are
                                    // cleared.
                                    if ((j - uiGrVon) < listDispoDetail[k].vVerfuegBest.Length)
                                    {
                                        listDispoDetail[k].vVerfuegBest[j - uiGrVon] = 0;
                                    }
                                }
                            }
                        }
                    }

                    // The article is exported only if the sum of the passing sizes reaches
                    // iExportMinBestandArtikel. Otherwise the method returns false and the filled
                    // lists must not be used.
                    if (iBestandsSumme >= m_Einstellungen.iExportMinBestandArtikel)
                    {
                        // Only for an article that passed: with bNurFilialenMitBestand, branches
                        // left with no positive size are removed.
                        if (m_Einstellungen.bNurFilialenMitBestand)
                        {
                            foreach (string strFil in slistBestandsFilialen.Keys)
                            {
                                // A branch missing from the detail list stays false, and the
                                // Remove below then does nothing.
                                bool bIstBestand = false;
                                if (slistBestandDetail.ContainsKey(strFil))
                                {
                                    for (uint j = uiGrVon; j <= uiGrBis; j++)
                                    {
                                        // Stops at the first size with positive stock. A branch
                                        // with no positive size after zeroing is removed.
                                        bIstBestand = (slistBestandDetail[strFil][j - 1] > 0);
                                        if (bIstBestand)
                                        {
                                            break;
                                        }
                                    }
                                }
                                if (!bIstBestand)
                                {
                                    slistBestandDetail.Remove(strFil);
                                }
                            }
                        }

                        // Deliveries are filtered only when they took part in the size sums.
                        if (m_Einstellungen.bVorhandeneDispoBeruecksichtigen)
                        {
                            // Iterates backwards so RemoveAt does not shift entries that have not
                            // been checked yet. Deliveries left with no positive size after
                            // zeroing are dropped.
                            for (int j = listDispoDetail.Count - 1; j >= 0; j--)
                            {
                                bool bIstDispo = false;
                                for (uint k = uiGrVon; k <= uiGrBis; k++)
                                {
                                    // The length check keeps sizes beyond a shorter delivery array
                                    // from being read, and such sizes count as not positive.
                                    bIstDispo = ((k - uiGrVon) < listDispoDetail[j].vVerfuegBest.Length && listDispoDetail[j].vVerfuegBest[k - uiGrVon] > 0);
                                    if (bIstDispo)
                                    {
                                        break;
                                    }
                                }
                                if (!bIstDispo)
                                {
                                    listDispoDetail.RemoveAt(j);
                                }
                            }
                        }
                    }
                    else // if (iBestandsSumme >= m_Einstellungen.iExportMinBestandArtikel)
                    {
                        // The details keep their zeroed content, but the caller must treat the
                        // article as not exported.
                        Erfolg = false;
                    }
                }

                #endregion
            }
            else // if (slistBestandsFilialen.Count > 0)
            {
                // No branch to read, so the article is not exported.
                Erfolg = false;
            }

            return Erfolg;
        }

        /// <summary>
        /// Disponenddatum ermitteln (Format: YYYYMMDD)
        /// </summary>
        /// <param name="strDekade"></param>
        /// <param name="strMonat"></param>
        /// <param name="strJahr"></param>
        /// <returns></returns>
        private string getExportData_Bestand_Dispo_DispoDatumYYYYMMDD(string strDekade, string strMonat, string strJahr)
        {
            // The empty string is returned whenever any part fails to convert.
            string strResult = "";
            int iTag = 1;

            try
            {
                // With DispoDatum set, strDekade already holds the day of the month. Otherwise it
                // is a decade, 1 to 3, mapped to the first day of that decade.
                if (MiroRo.Misc.AI_Einstellungen.DispoDatum)
                {
                    iTag = Convert.ToInt32(strDekade);
                }
                else
                {
                    switch (Convert.ToInt32(strDekade))
                    {
                        case 1:
                            {
                                // 1. Dekade (1. - 10. TAG) --> 1. Tag
                                iTag = 1;
                                break;
                            }
                        case 2:
                            {
                                // 2. Dekade (11. - 20. TAG) --> 11. Tag
                                iTag = 11;
                                break;
                            }
                        case 3:
                            {
                                // 3. Dekade (21. - 31. TAG) --> 21. Tag
                                iTag = 21;
                                break;
                            }
                        default:
                            // Any other decade, such as 0 or 4, falls back to day 1.
                            iTag = 1;
                            break;
                    }
                }

                // The year is padded to four digits and the month and day to two. Decade 2 of
                // month 3 gives 03 for the month and 11 for the day. The day is not checked
                // against the month's length here, unlike in the DateTime helper.
                strResult = String.Format("{0:D04}{1:D02}{2:D02}", Convert.ToInt32(strJahr), Convert.ToInt32(strMonat), iTag);
            }
            catch
            {
            }

            return strResult;
        }

        /// <summary>
        /// Disponenddatum ermitteln (Format: DateTime)
        /// </summary>
        /// <param name="strDekade"></param>
        /// <param name="strMonat"></param>
        /// <param name="strJahr"></param>
        /// <returns></returns>
        private DateTime getExportData_Bestand_Dispo_DispoDatumDate(string strDekade, string strMonat, string strJahr)
        {
            // MinValue is the failure marker that getExportData_Bestand_Dispo checks for.
            DateTime dtResult = DateTime.MinValue;
            int iTag = 1;

            try
            {
                if (MiroRo.Misc.AI_Einstellungen.DispoDatum)
                {
                    iTag = Convert.ToInt32(strDekade);
                }
                else
                {
                    switch (Convert.ToInt32(strDekade))
                    {
                        case 1:
                            {
                                // 1. Dekade (1. - 10. TAG) --> 1. Tag
                                iTag = 1;
                                break;
                            }
                        case 2:
                            {
                                // 2. Dekade (11. - 20. TAG) --> 11. Tag
                                iTag = 11;
                                break;
                            }
                        case 3:
                            {
                                // 3. Dekade (21. - 31. TAG) --> 21. Tag
                                iTag = 21;
                                break;
                            }
                        default:
                            iTag = 1;
                            break;
                    }
                }

                // An impossible combination, such as month 13 or day 31 in a 30-day month, throws,
                // and the catch leaves MinValue.
                dtResult = new DateTime(Convert.ToInt32(strJahr), Convert.ToInt32(strMonat), iTag);
            }
            catch
            {
            }

            return dtResult;
        }

        /// <summary>
        /// ersetzeSondezeichen
        /// </summary>
        /// <param name="strText"></param>
        /// <param name="slistReplaceHTMLChars"></param>
        /// <returns></returns>
        private string getExportData_ersetzeSondezeichen(string strText, SortedList<int, KeyValuePair<string, string>> slistReplaceHTMLChars)
        {
            // A null or empty replacement list returns strText unchanged.
            string strResult = strText;

            if (slistReplaceHTMLChars != null && slistReplaceHTMLChars.Count > 0)
            {
                // Each entry's value holds the search text as Key and the replacement as Value.
                foreach (var repair in slistReplaceHTMLChars)
                {
                    // Replacements run in ascending key order, each on the previous result. With 1
                    // mapping & to &amp; and 2 mapping < to &lt;, a < becomes &lt;. In the reverse
                    // order it would end as &amp;lt;.
                    strResult = strResult.Replace(repair.Value.Key, repair.Value.Value);
                }
            }

            return strResult;
        }

        /// <summary>
        /// getExportData_BlockFilialbestand
        /// </summary>
        /// <param name="Artikel"></param>
        /// <param name="slistBestandsFilialen"></param>
        /// <param name="ART_EING"></param>
        /// <param name="listBlockFilialbestand_FilialenWhitelist"></param>
        /// <param name="listBlockFilialbestand_FilialenBlacklist"></param>
        private void getExportData_BlockFilialbestand(MiroRo.Artikel.AI_Artikel Artikel,
                                                      ref SortedList<string, bool> slistBestandsFilialen,
                                                      ref DBDatei ART_EING,
                                                      List<string> listBlockFilialbestand_FilialenWhitelist,
                                                      List<string> listBlockFilialbestand_FilialenBlacklist)
        {
            // A value of 0 switches blocking off and leaves every branch as it is.
            if (m_Einstellungen.iBlockFilialbestand == 0)
            {
                return;
            }

            // Maps each branch that is checked to its relevant date. MinValue means no date, and
            // such a branch is never blocked.
            SortedList<string, DateTime> slistFilialen = new SortedList<string, DateTime>();

            // Iterates over a copy of the keys, because the source list's values are changed at
            // the end.
            foreach (string strFiliale in new List<string>(slistBestandsFilialen.Keys))
            {
                // Mode 0 checks every branch, mode 1 only whitelisted ones and mode 2 all but
                // blacklisted ones. Any other mode checks none.
                if (m_Einstellungen.iBlockFilialbestand_ModusFilialen == 0 ||
                    (m_Einstellungen.iBlockFilialbestand_ModusFilialen == 1 && listBlockFilialbestand_FilialenWhitelist.Contains(strFiliale)) ||
                    (m_Einstellungen.iBlockFilialbestand_ModusFilialen == 2 && !listBlockFilialbestand_FilialenBlacklist.Contains(strFiliale)))
                {
                    slistFilialen.Add(strFiliale, DateTime.MinValue);
                }
            }

            // Modes 1 and 2 give every checked branch the same article date, from
            // getErstEinsatzDatum or getEinsatzDatum. Modes 3 and 4 read a date per branch from
            // ART_EING. Other values leave every date at MinValue.
            switch (m_Einstellungen.iBlockFilialbestand)
            {
                case 1:
                case 2:
                    #region HIS-Datum

                    // An exception while reading the date leaves every branch at MinValue, so
                    // nothing is blocked.
                    try
                    {
                        DateTime dateDatum = (m_Einstellungen.iBlockFilialbestand == 1 ? Artikel.getErstEinsatzDatum() : Artikel.getEinsatzDatum());

                        // Year 1 marks an unset date, which leaves every branch at MinValue, so
                        // nothing is blocked.
                        if (dateDatum.Year > 1)
                        {
                            foreach (string strFiliale in new List<string>(slistFilialen.Keys))
                            {
                                slistFilialen[strFiliale] = dateDatum;
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }

                    #endregion
                    break;
                case 3:
                case 4:
                    #region Sort1

                    // ART_EING is passed by ref, and its record position ends up after this
                    // article's records.
                    string strArtIArtNr = Artikel.getIArtNr();
                    // ART_EING must be sorted by IARTNR. Reading stops at the first record of a
                    // different article or at end of file.
                    ART_EING.HISSeek(strArtIArtNr);

                    while (ART_EING.GetStr("IARTNR") == strArtIArtNr && !ART_EING.eof())
                    {
                        string strFiliale = ART_EING.GetStr("FILIALE");
                        // Records of branches that are not checked are skipped, but the cursor
                        // still advances.
                        if (slistFilialen.ContainsKey(strFiliale))
                        {
                            DateTime dateDatum;
                            try
                            {
                                // A record whose year, month or day does not form a valid date
                                // falls into the catch and is ignored.
                                dateDatum = new DateTime(Convert.ToInt32(ART_EING.GetStr("JAHR")),
                                                         Convert.ToInt32(ART_EING.GetStr("MONAT")),
                                                         Convert.ToInt32(ART_EING.GetStr("TAG")),
                                                         0, 0, 0);
                                dateDatum = dateDatum.Date;
                            }
                            catch
                            {
                                dateDatum = DateTime.MinValue;
                            }

                            if (dateDatum > DateTime.MinValue)
                            {
                                // The first valid date always wins. After that, mode 3 keeps the
                                // earliest date and mode 4 keeps the latest.
                                if ((slistFilialen[strFiliale] == DateTime.MinValue) ||
                                    (m_Einstellungen.iBlockFilialbestand == 3 && dateDatum < slistFilialen[strFiliale]) ||
                                    (m_Einstellungen.iBlockFilialbestand == 4 && dateDatum > slistFilialen[strFiliale]))
                                {
                                    slistFilialen[strFiliale] = dateDatum;
                                }
                            }
                        }

                        ART_EING.HISSkip();
                    }

                    #endregion
                    break;
            }

            // The cut-off comes from the current clock, not from m_dtTimeStampStart, which the
            // delivery day limit uses.
            DateTime dateAkt = DateTime.Now;
            dateAkt = dateAkt.AddDays(-1 * m_Einstellungen.iBlockFilialbestand_AnzahlTage);
            // The cut-off is midnight N days ago. With N = 7, a date exactly 7 days back is still
            // blocked, because the comparison is >=.
            DateTime dateGrenze = dateAkt.Date;

            foreach (KeyValuePair<string, DateTime> kvp in slistFilialen)
            {
                // A branch is blocked when its date is on or after the cut-off. With 7 days, a
                // date 3 days ago blocks the branch, one 10 days ago does not, and a future date
                // also blocks.
                if (kvp.Value != DateTime.MinValue &&
                    kvp.Value >= dateGrenze)
                {
                    // The branch stays in the list with the value false, so
                    // getExportData_Bestand_Dispo still visits it but copies no quantities.
                    slistBestandsFilialen[kvp.Key] = false;
                }
            }
        }

        /// <summary>
        /// Overload with no file-name suffix.
        /// </summary>
        private int SchreibeXMLExport(string strIShopNr,
                                      AI_IShopDataExport Export,
                                      bool bUpdate,
                                      string strDebugDatei,
                                      string strIniDatei)
        {
            return SchreibeXMLExport(strIShopNr, Export, bUpdate, strDebugDatei, strIniDatei, "");
        }

        /// <summary>
        /// Sorts the articles, writes the XML or JSON file and optionally zips it, then always
        /// calls BackupXML. Returns 1 on success and -1 if writing or zipping failed.
        /// </summary>
        private int SchreibeXMLExport(string strIShopNr,
                                      AI_IShopDataExport Export,
                                      bool bUpdate,
                                      string strDebugDatei,
                                      string strIniDatei,
                                      string strDateinameErgaenzung)
        {
            // 1 means success. It is set to -1 when zipping fails or an exception occurs while
            // writing.
            int iErr = 1;

            // An empty debug file name is replaced by the shop's default, and the ini file is
            // resolved from it.
            if (strDebugDatei == string.Empty) { strDebugDatei = GlobaleFunktionen.getDebugDatei(strIShopNr); }
            strIniDatei = GlobaleFunktionen.getIniDatei_HisIShop(strIniDatei, strDebugDatei);

            string strExportDateiname, strZipDateiname;

            // Used only by the random sort, where it holds, for each target slot, the index of the
            // article placed there.
            int[] iArray = new int[Export.Artikeldaten.Artikel.Length];

            string[] strArrDateinamen;

            // The sort code is compared in upper case, so a and A both sort by AI_SortArtikelNr2.
            switch (m_Einstellungen.strSortierung.ToUpper())
            {
                case "A":
                    IComparer MyComparer = new AI_SortArtikelNr2();
                    Array.Sort(Export.Artikeldaten.Artikel, MyComparer);
                    break;
                case "F":
                    MyComparer = new AI_SortFabArtNr2();
                    Array.Sort(Export.Artikeldaten.Artikel, MyComparer);
                    break;
                // Random order: each source index is placed in a free, randomly chosen slot,
                // retrying on collisions until all slots are full. This gives a permutation, but
                // it slows down as the array fills.
                case "Z":
                    int iRand = 0;

                    DateTime dateNow = DateTime.Now;
                    // The seed is taken from the clock ticks, so each run shuffles differently.
                    Random rndZ = new Random((int)dateNow.Ticks);

                    for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                    {
                        // -1 marks a slot that no article has taken yet.
                        iArray[i] = -1;
                    }

                    for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                    {
                        iRand = rndZ.Next(Export.Artikeldaten.Artikel.Length);
                        while (iArray[iRand] != -1)
                        {
                            iRand = rndZ.Next(Export.Artikeldaten.Artikel.Length);
                        }
                        iArray[iRand] = i;
                    }

                    // Built in a separate array first, so the original order is still readable
                    // while the permutation is applied.
                    AI_IShopArtikel[] sArtArray = new AI_IShopArtikel[Export.Artikeldaten.Artikel.Length];
                    for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                    {
                        sArtArray[i] = Export.Artikeldaten.Artikel[iArray[i]];
                    }

                    for (int i = 0; i < Export.Artikeldaten.Artikel.Length; i++)
                    {
                        Export.Artikeldaten.Artikel[i] = sArtArray[i];
                    }
                    break;
                case "QUASAVIK":
                    MyComparer = new AI_SortQuasavik();
                    Array.Sort(Export.Artikeldaten.Artikel, MyComparer);
                    break;
                // Unknown sort codes sort by IArtNr only for update exports; full exports keep the
                // incoming order.
                default:
                    if (bUpdate)
                    {
                        MyComparer = new AI_SortIArtNr2();
                        Array.Sort(Export.Artikeldaten.Artikel, MyComparer);
                    }
                    break;
            }

            // Update files carry the start timestamp in their name. Older update files and zips of
            // this shop in the working directory are deleted first, and delete errors are ignored.
            if (bUpdate)
            {
                // Taken from the export start, so every update file of one run carries the same
                // timestamp.
                string strOutputTimeStamp = m_strTimeStampStart_yyyyMMddHHmmss;

                if (m_Einstellungen.ExportFormatIsJson())
                {
                    // For shop 12 with no suffix, the name is HisExport_12_ followed by the
                    // timestamp and .json, in the current directory.
                    strExportDateiname = "HisExport_" + strIShopNr + "_" + strOutputTimeStamp + strDateinameErgaenzung + ".json";
                }
                else
                {
                    strExportDateiname = "HisExport_" + strIShopNr + "_" + strOutputTimeStamp + strDateinameErgaenzung + ".xml";
                }

                strZipDateiname = "HisExport_" + strIShopNr + "_" + strOutputTimeStamp + strDateinameErgaenzung + ".zip";

                try
                {
                    if (m_Einstellungen.ExportFormatIsJson())
                    {
                        // The underscore after the shop number keeps the full-export file
                        // HisExport_12.json from matching, and it also keeps shop 1 from matching
                        // shop 12.
                        strArrDateinamen = Directory.GetFiles(Directory.GetCurrentDirectory(), "HisExport_" + strIShopNr + "_*.json");
                    }
                    else
                    {
                        strArrDateinamen = Directory.GetFiles(Directory.GetCurrentDirectory(), "HisExport_" + strIShopNr + "_*.xml");
                    }
                    foreach (string strFile_DelSingle in strArrDateinamen)
                    {
                        File.Delete(strFile_DelSingle);
                    }

                    strArrDateinamen = Directory.GetFiles(Directory.GetCurrentDirectory(), "HisExport_" + strIShopNr + "_*.zip");
                    foreach (string strFile_DelZip in strArrDateinamen)
                    {
                        File.Delete(strFile_DelZip);
                    }
                }
                catch (Exception)
                {
                }
            }
            else
            {
                if (m_Einstellungen.ExportFormatIsJson())
                {
                    strExportDateiname = "HisExport_" + strIShopNr + strDateinameErgaenzung + ".json";
                }
                else
                {
                    strExportDateiname = "HisExport_" + strIShopNr + strDateinameErgaenzung + ".xml";
                }

                // A full export reuses the same fixed name on every run.
                strZipDateiname = "HisExport_" + strIShopNr + strDateinameErgaenzung + ".zip";
            }

            // Only the export file itself goes into the zip.
            strArrDateinamen = new string[1];
            strArrDateinamen[0] = strExportDateiname;

            try
            {
                // The old file is removed before writing. File.Delete does not throw when the file
                // does not exist.
                File.Delete(strExportDateiname);

                if (m_Einstellungen.ExportFormatIsJson())
                {
                    // Export format 3 writes compact JSON and the other JSON formats write
                    // indented JSON. For XML, format 1 writes it unindented and other formats
                    // indent with one tab.
                    if (m_Einstellungen.iExportFormat == 3)
                    {
                        File.WriteAllText(strExportDateiname, JsonConvert.SerializeObject((Export), Newtonsoft.Json.Formatting.None));
                    }
                    else
                    {
                        File.WriteAllText(strExportDateiname, JsonConvert.SerializeObject((Export), Newtonsoft.Json.Formatting.Indented));
                    }
                }
                else
                {
                    // Export names are relative, so the file is written to the current directory,
                    // the same place the update cleanup searches.
                    XmlSerializer SerXML = new XmlSerializer(typeof(AI_IShopDataExport));
                    XmlTextWriter xmltw = new XmlTextWriter(strExportDateiname, null);

                    if (m_Einstellungen.iExportFormat == 1)
                    {
                        xmltw.Formatting = System.Xml.Formatting.None;
                    }
                    else
                    {
                        xmltw.Indentation = 1;
                        xmltw.IndentChar = '\t';
                        xmltw.Formatting = System.Xml.Formatting.Indented;
                    }

                    SerXML.Serialize(xmltw, Export);
                    // Closing flushes the writer, so the file is complete before the JSON copy and
                    // the zip read it.
                    xmltw.Close();

                    // For shop 703 with that flag set, a compact JSON copy is also written and
                    // uploaded by FTP using the *_JSON keys of the shop's ini section, then
                    // deleted. Failures here are only logged and do not change the return value.
                    if (strIShopNr == "703" && TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_QUADATO"))
                    {
                        #region Quadato-Spezial

                        TaldeVik.DBCode.Write_Prot($"Quadato-Spezial JSON - Start", strDebugDatei, true);

                        try
                        {
                            TaldeVik.DBCode.Write_Prot($"  Erzeuge JSON-Datei", strDebugDatei, true);
                            // The JSON copy takes the XML file's name with a .json extension and
                            // uses the serializer's default compact formatting.
                            string strDateinameOhneExtension = System.IO.Path.GetFileNameWithoutExtension(strExportDateiname);
                            string strJsonDateiname = strDateinameOhneExtension + ".json";
                            File.WriteAllText(strJsonDateiname, JsonConvert.SerializeObject((Export)));

                            //Filialspezifische Daten
                            string strSection = "HISSHOP_" + strIShopNr;
                            const string strAppend = "_JSON";
                            // Values come from the section HISSHOP_ plus the shop number, with
                            // _JSON appended to each key. A non-numeric FTPArt or FTPPort throws,
                            // and the catch below only logs it.
                            var SerInfo = new AI_IShopEinstellungen_FTP
                            {
                                iFTPArt = Convert.ToInt32(MiroRoNET.GetIni(strSection, "FTPArt" + strAppend, "0", strIniDatei)),
                                strFTPServer = MiroRoNET.GetIni(strSection, "FTPServer" + strAppend, "", strIniDatei),
                                strFTPBenutzer = MiroRoNET.GetIni(strSection, "FTPBenutzer" + strAppend, "", strIniDatei),
                                strFTPPasswort = MiroRoNET.GetIni(strSection, "FTPPasswort" + strAppend, "", strIniDatei),
                                iFTPPort = Convert.ToInt32(MiroRoNET.GetIni(strSection, "FTPPort" + strAppend, "0", strIniDatei)),
                                bFTPPassiv = MiroRoNET.GetIni(strSection, "FTPPassiv" + strAppend, "1", strIniDatei) == "1",
                                strFTPVerzeichnis = MiroRoNET.GetIni(strSection, "FTPVerzeichnis" + strAppend, "", strIniDatei),
                                strFTPDatenVerzeichnis = MiroRoNET.GetIni(strSection, "FTPDatenVerzeichnis" + strAppend, "", strIniDatei),
                                strFTPBilderVerzeichnis = MiroRoNET.GetIni(strSection, "FTPBilderVerzeichnis" + strAppend, "", strIniDatei),
                                strFTPFingerprint = MiroRoNET.GetIni(strSection, "FTPFingerprint" + strAppend, "", strIniDatei),
                                iFTPTimeout = MiroRoNET.GetIni(strSection, "FTPTimeout" + strAppend, AI_FTP.getStandardTimeOut(), strIniDatei),
                                bFTPKomplettExport = MiroRoNET.GetIni(strSection, "FTPKomplettExport" + strAppend, "1", strIniDatei) == "1",
                                bFTPUpdateExport = MiroRoNET.GetIni(strSection, "FTPUpdateExport" + strAppend, "1", strIniDatei) == "1",
                                bFTPUpdateBestandExport = MiroRoNET.GetIni(strSection, "FTPUpdateBestandExport" + strAppend, "1", strIniDatei) == "1",
                                bFTPKomplettBestandExport = MiroRoNET.GetIni(strSection, "FTPKomplettBestandExport" + strAppend, "1", strIniDatei) == "1",
                                bFTPBilduebertragung = MiroRoNET.GetIni(strSection, "Bilduebertragung" + strAppend, "1", strIniDatei) == "1",
                                bFTPRenameFile = MiroRoNET.GetIni(strSection, "FTPRenameFile" + strAppend, "1", strIniDatei) == "1",
                                bFTPCheckUpload = MiroRoNET.GetIni(strSection, "FTPCheckUpload" + strAppend, "1", strIniDatei) == "1",
                            };

                            //FTP-Protokoll
                            var enArt = (AI_FTP.AI_FTPArt)SerInfo.iFTPArt;

                            //FTP-Test
                            bool bFingerprintChanged = false;
                            // The upload is attempted only when the connection test succeeds.
                            TaldeVik.DBCode.Write_Prot($"  Teste FTP-Verbindung", strDebugDatei, true);
                            if (AI_FTP.TestConnection(SerInfo.strFTPServer, SerInfo.strFTPBenutzer, SerInfo.strFTPPasswort, SerInfo.iFTPPort, SerInfo.bFTPPassiv, AI_FTP.getProtokoll(enArt), AI_FTP.getFtpSecure(enArt), ref SerInfo.strFTPFingerprint, ref bFingerprintChanged, SerInfo.iFTPTimeout, ""))
                            {
                                if (bFingerprintChanged)
                                {
                                    // A changed server fingerprint returned by the connection test
                                    // is saved back to the ini.
                                    MiroRoNET.SetIni(SerInfo.strFTPFingerprint.TrimEnd(), strSection, "FTPFingerprint" + strAppend, strIniDatei);
                                }
                                TaldeVik.DBCode.Write_Prot($"  Starte FTP-Upload", strDebugDatei, true);
                                // Uploads the file found at GetSCHUH() plus the JSON name into
                                // strFTPVerzeichnis.
                                if (AI_FTP.Connect(TaldeVik.DBCode.GetSCHUH() + strJsonDateiname, strJsonDateiname, SerInfo.strFTPServer, SerInfo.strFTPBenutzer, SerInfo.strFTPPasswort, SerInfo.strFTPVerzeichnis, SerInfo.iFTPPort, SerInfo.bFTPPassiv, true, false, AI_FTP.getProtokoll(enArt), AI_FTP.getFtpSecure(enArt), SerInfo.iFTPTimeout, SerInfo.strFTPFingerprint, false, "")) {
                                    TaldeVik.DBCode.Write_Prot($"  FTP-Upload OK", strDebugDatei, true);
                                }
                                else
                                {
                                    TaldeVik.DBCode.Write_Prot($"  FTP-Upload Fehler", strDebugDatei, true);
                                }
                            }
                            else
                            {
                                TaldeVik.DBCode.Write_Prot($"  FEHLER bei FTP-Upload", strDebugDatei, true);
                            }

                            //JSON-Datei löschen
                            try
                            {
                                // The JSON copy is deleted whether or not the upload worked.
                                if (File.Exists(strJsonDateiname))
                                {
                                    TaldeVik.DBCode.Write_Prot($"  Lösche Datei: {strJsonDateiname}", strDebugDatei, true);
                                    File.Delete(strJsonDateiname);
                                }
                            }
                            catch (Exception ex)
                            {
                                TaldeVik.DBCode.Write_Prot($"  Fehler: {ex.ToString()}", strDebugDatei, true);
                            }
                        }
                        catch (Exception ex)
                        {
                            TaldeVik.DBCode.Write_Prot($"  Fehler: {ex.ToString()}", strDebugDatei, true);
                        }

                        TaldeVik.DBCode.Write_Prot($"Quadato-Spezial JSON - Ende", strDebugDatei, true);

                        #endregion
                    }
                }

                if (m_Einstellungen.bZipXML)
                {
                    TaldeVik.DBCode.Write_Prot("Erstelle Zip-Datei " + strZipDateiname, strDebugDatei, true);
                    // strArrDateinamen holds only the export file, and a failed zip sets the
                    // result to -1.
                    if (MidaVik.MidaVik.createZip(strZipDateiname, strArrDateinamen, true, true))
                    {
                        TaldeVik.DBCode.Write_Prot("Zip-Datei " + strZipDateiname + " wurde erstellt.", strDebugDatei, true);
                    }
                    else
                    {
                        TaldeVik.DBCode.Write_Prot("Zip-Datei " + strZipDateiname + " konnte nicht erstellt werden.", strDebugDatei, true);
                        iErr = -1;
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and -1 is returned, but BackupXML below still runs.
                TaldeVik.DBCode.Write_Prot(ex.ToString(), strDebugDatei, true);
                iErr = -1;
            }

            // Runs after both success and failure, with the export file name as computed above.
            BackupXML(strIShopNr, strExportDateiname, strDebugDatei, strIniDatei);

            return iErr;
        }
    }
}
