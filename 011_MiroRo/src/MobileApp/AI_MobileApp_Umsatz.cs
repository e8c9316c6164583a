/*
 * Aggregates sales figures per branch and per time bucket (year/month, day, or day plus hour) for
 * a mobile app, optionally alongside a comparison period whose records are mapped onto the
 * matching current-period bucket. ermittleMobileApp_Umsatz reads either BRM_UMS alone or VERKAUF,
 * RCKNAHME and optionally VERKFEHL, plus optionally VERKTEMP. It filters each record by branch and
 * period, builds a bucket key with getKey and adds the record to an AI_MobileApp_Umsatz entry in
 * one shared SortedList. Every accepted record is added twice: once under its own branch and once
 * under the combined branch code from AI_Einstellungen.SumZeiFIL(). Comparison-period records go
 * into separate VJ totals of the same entries, so each entry carries both periods side by side. A
 * wait form, when one is passed, is driven by a helper that tracks the current file and date
 * across all loops.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TaldeVik;
using HISForm.Tools;
using MiroRo.Misc;

namespace MiroRo.MobileApp
{
    /// <summary>
    /// Selects the bucket granularity: Jahresumsatz keys by year and month, Monatsumsatz by year,
    /// month and day, Tagesumsatz by year, month, day and hour (see getKey).
    /// </summary>
    public enum EMobileApp_Umsatz_Modus { Jahresumsatz, Monatsumsatz, Tagesumsatz };

    /// <summary>
    /// Kinds of a till line (field ART of VERKTEMP), numbered as the tills number them.
    /// </summary>
    public static class EVerkTempArt
    {
        public const int Rueckgabe = 7;
        public static int Rueckkauf => throw new NotImplementedException("EVerkTempArt.Rueckkauf");
    }

    /// <summary>
    /// One aggregation bucket: a branch plus a year/month/day/hour slot, holding running count and
    /// amount totals for the current period and, separately, for the comparison (VJ) period.
    /// </summary>
    public class AI_MobileApp_Umsatz
    {
        /// <summary>
        /// Identity of the bucket, stored exactly as passed; day and hour are empty strings when
        /// the mode does not use them.
        /// </summary>
        private string m_strFiliale;
        private string m_strJahr;
        private string m_strMonat;
        private string m_strTag;
        private string m_strStunde;
        /// <summary>
        /// Current-period totals; all six totals start at zero and only change through
        /// addiereUmsatz.
        /// </summary>
        private double m_dUmsatz_Summe;
        private double m_dUmsatz_SummeMandant;
        private int m_iUmsatz_Anzahl;
        /// <summary>
        /// Comparison-period totals, kept apart from the current ones so one entry can show both
        /// periods for the same bucket.
        /// </summary>
        private double m_dUmsatz_SummeVJ;
        private double m_dUmsatz_SummeMandantVJ;
        private int m_iUmsatz_AnzahlVJ;

        /// <summary>
        /// Stores the bucket identity only; totals stay at their default zero until addiereUmsatz
        /// is called.
        /// </summary>
        public AI_MobileApp_Umsatz(string strFiliale, string strJahr, string strMonat, string strTag, string strStunde)
        {
            m_strFiliale = strFiliale;
            m_strJahr = strJahr;
            m_strMonat = strMonat;
            m_strTag = strTag;
            m_strStunde = strStunde;
        }

        /// <summary>
        /// Rebuilds the bucket key from this instance's stored fields, so it matches the key under
        /// which ermittleMobileApp_Umsatz stored the entry when called with the same mode.
        /// </summary>
        public string getKey(EMobileApp_Umsatz_Modus iModus)
        {
            return getKey(iModus, m_strFiliale, m_strJahr, m_strMonat, m_strTag, m_strStunde);
        }

        public string Filiale
        {
            get { return m_strFiliale;}
        }
        public string Jahr
        {
            get { return m_strJahr; }
        }
        public string Monat
        {
            get { return m_strMonat; }
        }
        public string Tag
        {
            get { return m_strTag; }
        }
        public string Stunde
        {
            get { return m_strStunde; }
        }
        /// <summary>
        /// Date as yyyyMMdd with zero padding, e.g. Monat "3" becomes "03"; an empty Tag
        /// (Jahresumsatz mode) becomes "00".
        /// </summary>
        public string Umsatz_Datum
        {
            get { return m_strJahr.PadLeft(4, '0') + m_strMonat.PadLeft(2, '0') + m_strTag.PadLeft(2, '0'); }
        }
        /// <summary>
        /// Same padded parts as Umsatz_Datum but dash-separated (yyyy-MM-dd); an empty Tag also
        /// yields "00" here.
        /// </summary>
        public string Datum4Export
        {
            get { return m_strJahr.PadLeft(4, '0') + "-" + m_strMonat.PadLeft(2, '0') + "-" + m_strTag.PadLeft(2, '0'); }
        }

        /// <summary>
        /// Adds one record's count and amounts either to the comparison totals or to the current
        /// totals, never both; callers pass negative values for returns, so totals can drop below
        /// zero.
        /// </summary>
        public void addiereUmsatz(int iAnzahl, double dBetrag, double dBetragMandant, bool bVorjahr)
        {
            if (bVorjahr)
            {
                m_iUmsatz_AnzahlVJ += iAnzahl;
                m_dUmsatz_SummeVJ += dBetrag;
                m_dUmsatz_SummeMandantVJ += dBetragMandant;
            }
            else
            {
                m_iUmsatz_Anzahl += iAnzahl;
                m_dUmsatz_Summe += dBetrag;
                m_dUmsatz_SummeMandant += dBetragMandant;
            }
        }

        /// <summary>
        /// Current-period count; this is the sum of the counts passed in, which may be quantities
        /// or plus/minus one per record depending on the source file.
        /// </summary>
        public int Umsatz_Anzahl
        {
            get { return m_iUmsatz_Anzahl; }
        }
        public double Umsatz_Summe
        {
            get { return m_dUmsatz_Summe; }
        }
        public double Umsatz_SummeMandant
        {
            get { return m_dUmsatz_SummeMandant; }
        }

        /// <summary>
        /// Comparison-period counterparts of the three current-period totals above.
        /// </summary>
        public int Umsatz_AnzahlVJ
        {
            get { return m_iUmsatz_AnzahlVJ; }
        }
        public double Umsatz_SummeVJ
        {
            get { return m_dUmsatz_SummeVJ; }
        }
        public double Umsatz_SummeMandantVJ
        {
            get { return m_dUmsatz_SummeMandantVJ; }
        }

        /// <summary>
        /// Builds the SortedList key so that string order is chronological first and by branch
        /// second. Year is padded to 4 digits and month to 2. Monatsumsatz and Tagesumsatz append a
        /// 2-digit day, and Tagesumsatz then appends "_" plus a 2-digit hour. The branch always
        /// follows last after "_". For Tagesumsatz the shape is yyyyMMdd_HH_Filiale, with Stunde
        /// "9" becoming "09". Parts not used by the mode are ignored, so they may be empty strings.
        /// </summary>
        public static string getKey(EMobileApp_Umsatz_Modus iModus, string strFiliale, string strJahr, string strMonat, string strTag, string strStunde)
        {
            string strKey = strJahr.PadLeft(4, '0') + strMonat.PadLeft(2, '0');

            if (iModus == EMobileApp_Umsatz_Modus.Monatsumsatz || iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
            {
                strKey += strTag.PadLeft(2, '0');
            }

            if (iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
            {
                strKey += "_" + strStunde.PadLeft(2, '0');
            }

            strKey += "_" + strFiliale;

            return strKey;
        }

        /// <summary>
        /// Walks the chosen source files over the date range (and the comparison range when given)
        /// and returns the buckets keyed by getKey. Passing DateTime.MaxValue for either comparison
        /// bound turns the comparison pass off. bBRM_UMS chooses BRM_UMS instead of
        /// VERKAUF/RCKNAHME/VERKFEHL; VERKTEMP is read in addition when bVERKTEMP is set. Only
        /// records whose FILIALE is in listFilialen are counted. wait may be null, in which case no
        /// progress is reported.
        /// </summary>
        public static SortedList<string, AI_MobileApp_Umsatz> ermittleMobileApp_Umsatz(DateTime dtDatumVon, DateTime dtDatumBis, DateTime dtDatumVonVJ, DateTime dtDatumBisVJ, List<string> listFilialen, bool bBRM_UMS, bool bVERKFEHL, bool bVERKTEMP, EMobileApp_Umsatz_Modus iModus, ref AI_WaitForm wait)
        {
            string strFiliale;
            // Branch code under which every record is also summed, producing one combined entry
            // per time bucket next to the per-branch entries.
            string strMandantFilial = AI_Einstellungen.SumZeiFIL();

            // Datum
            string strJahr = "";
            string strMonat = "";
            string strTag = "";
            string strStunde = "";

            string strKey;
            string strKeyMandantFilial;

            double dBetrag;
            double dBetragMandant;
            int iMenge;

            // The comparison pass runs only when both comparison bounds differ from
            // DateTime.MaxValue; then every file loop runs twice, with pass 2 being the comparison
            // period.
            bool bVorjahr = (dtDatumVonVJ != DateTime.MaxValue && dtDatumBisVJ != DateTime.MaxValue);
            bool bVorjahrDurchlauf;

            string strDatumVon;
            string strDatumBis;

            // Number of passes per file: 1 without a comparison period, 2 with one.
            int iDurchlaeufe = (bVorjahr ? 2 : 1);

            // The helper's file counter and last file/date strings persist across all file loops,
            // so it can tell when a new file or a new date starts.
            bool bWait = (wait != null);
            int iZaehlerDatei = 0;
            int iAnzahlDateienMax = 0;
            string strDateiLetzt = "";
            string strDatumLetzt = "";

            SortedList<string, string> slistJahrMonatTagZuVJ;
            SortedList<string, AI_MobileApp_Umsatz> slistMobileApp_Umsatz;

            #region init wait

            // Counts the files that will be read: 1 for BRM_UMS, otherwise 2 for VERKAUF and
            // RCKNAHME plus 1 for VERKFEHL, and 1 more for VERKTEMP.
            if (bWait)
            {
                if (bBRM_UMS)
                {
                    iAnzahlDateienMax++;
                }
                else
                {
                    iAnzahlDateienMax += 2;

                    if (bVERKFEHL)
                    {
                        iAnzahlDateienMax++;
                    }
                }

                if (bVERKTEMP)
                {
                    iAnzahlDateienMax++;
                }

                // Progress maximum is files times days in the range, e.g. 3 files over 7 days
                // gives 21 steps; the helper advances one step per new date within a file.
                int iAnzahlTageMax = iAnzahlDateienMax * ((dtDatumBis - dtDatumVon).Days + 1);

                if (bVorjahr)
                {
                    iAnzahlTageMax = iAnzahlDateienMax * ((dtDatumBisVJ - dtDatumVonVJ).Days + 1);
                }

                wait.setRange(0, iAnzahlTageMax, 1);
            }

            #endregion

            #region Umsatzzeitraum Vorjahr → aktueller Umsatzzeitraum

            // Maps each comparison-period bucket (yyyyMM or yyyyMMdd) to the current-period bucket
            // at the same offset from the range start, so comparison records land in the entries
            // of the current period they are compared with.
            slistJahrMonatTagZuVJ = new SortedList<string, string>();

            if (bVorjahr)
            {
                int iZaehler = 0;

                switch (iModus)
                {
                    // Yearly mode pairs months: the i-th month after dtDatumVonVJ maps to the i-th
                    // month after dtDatumVon, running until the current range's end month is
                    // reached.
                    case EMobileApp_Umsatz_Modus.Jahresumsatz:
                        while (string.Compare(dtDatumVon.AddMonths(iZaehler).ToString("yyyyMM"), dtDatumBis.ToString("yyyyMM")) <= 0)
                        {
                            slistJahrMonatTagZuVJ.Add(dtDatumVonVJ.AddMonths(iZaehler).ToString("yyyyMM"), dtDatumVon.AddMonths(iZaehler).ToString("yyyyMM"));
                            iZaehler++;
                        }
                        break;

                    // Month and day modes pair days: the i-th day after dtDatumVonVJ maps to the
                    // i-th day after dtDatumVon, over as many days as the current range has.
                    // Comparison records outside these pairs are later skipped.
                    case EMobileApp_Umsatz_Modus.Monatsumsatz:
                    case EMobileApp_Umsatz_Modus.Tagesumsatz:
                        while (dtDatumVon.AddDays(iZaehler).Date <= dtDatumBis.Date)
                        {
                            slistJahrMonatTagZuVJ.Add(dtDatumVonVJ.AddDays(iZaehler).ToString("yyyyMMdd"), dtDatumVon.AddDays(iZaehler).ToString("yyyyMMdd"));
                            iZaehler++;
                        } 
                        break;
                }
            }

            #endregion

            #region ermittle MobileApp_Umsatz

            // Result list shared by all file loops below; entries are created on first use of a
            // key and then summed into.
            slistMobileApp_Umsatz = new SortedList<string, AI_MobileApp_Umsatz>();

            #region BRM_UMS

            if (bBRM_UMS)
            {
                // BRM_UMS carries hour, quantity and amount per record; it is read instead of the
                // single-transaction files when bBRM_UMS is set.
                using (DBDatei datBRM_UMS = new DBDatei("BRM_UMS"))
                {
                    if (datBRM_UMS.isValid() && datBRM_UMS.select("BRM_UMS") == DBCode.__r4success)
                    {
                        for (int iDurchlauf = 1; iDurchlauf <= iDurchlaeufe; iDurchlauf++)
                        {
                            // Pass 1 uses the current range and books into current totals; pass 2
                            // uses the comparison range and books into the VJ totals.
                            if (iDurchlauf == 1)
                            {
                                bVorjahrDurchlauf = false;
                                strDatumVon = dtDatumVon.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBis.ToString("yyyyMMdd");
                            }
                            else
                            {
                                bVorjahrDurchlauf = true;
                                strDatumVon = dtDatumVonVJ.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBisVJ.ToString("yyyyMMdd");
                            }

                            // The cursor is positioned with the start date as yyyyMMdd. It then
                            // moves forward while the record's JAHR+MONAT+TAG string is not after
                            // the end date and the file is not exhausted. That string comparison
                            // is chronological only as long as the fields form fixed-width digit
                            // strings.
                            datBRM_UMS.HISSeek(strDatumVon);
                            while (string.Compare(datBRM_UMS.GetStr("JAHR") + datBRM_UMS.GetStr("MONAT") + datBRM_UMS.GetStr("TAG"), strDatumBis) <= 0 && !datBRM_UMS.eof())
                            {
                                datBRM_UMS.recNo();

                                if (bWait)
                                {
                                    ermittleMobileApp_Umsatz_updateWaitForm(ref wait, ref iZaehlerDatei, iAnzahlDateienMax, ref strDateiLetzt, "BRM_UMS", iDurchlaeufe, iDurchlauf, ref strDatumLetzt, datBRM_UMS.GetStr("JAHR") + datBRM_UMS.GetStr("MONAT") + datBRM_UMS.GetStr("TAG"));
                                }

                                strFiliale = datBRM_UMS.GetStr("FILIALE");

                                // Records of branches not requested are skipped; the cursor must
                                // still be advanced before continue, or the loop would revisit the
                                // same record forever.
                                if (!listFilialen.Contains(strFiliale))
                                {
                                    datBRM_UMS.HISSkip();
                                    continue;
                                }

                                // Fills strJahr/strMonat/strTag with the current-period bucket. In
                                // the comparison pass a record whose date has no mapped current
                                // bucket is skipped.
                                if (!getJahrMontagTagZuVJ(bVorjahrDurchlauf, iModus, ref slistJahrMonatTagZuVJ, datBRM_UMS.GetStr("JAHR"), datBRM_UMS.GetStr("MONAT"), datBRM_UMS.GetStr("TAG"), ref strJahr, ref strMonat, ref strTag))
                                {
                                    datBRM_UMS.HISSkip();
                                    continue;
                                }

                                // The hour only matters for Tagesumsatz; in other modes strStunde
                                // stays empty and getKey ignores it.
                                if (iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                                {
                                    strStunde = datBRM_UMS.GetStr("STUNDE").Trim();
                                }

                                dBetrag = datBRM_UMS.GetDouble("VKIST");
                                dBetragMandant = datBRM_UMS.GetDouble("VKIST");
                                // BRM_UMS contributes its MENGE field as the count, whereas the
                                // single-transaction files below count each record as one.
                                iMenge = datBRM_UMS.GetInt("MENGE");

                                // Two keys for the same bucket: one for the record's branch and
                                // one for the combined branch, so every record feeds both entries.
                                strKey = getKey(iModus, strFiliale, strJahr, strMonat, strTag, strStunde);
                                strKeyMandantFilial = getKey(iModus, strMandantFilial, strJahr, strMonat, strTag, strStunde);

                                // Entries are created lazily; the bucket values come from the
                                // mapped current period, so a comparison-only bucket still carries
                                // current-period date parts.
                                if (!slistMobileApp_Umsatz.ContainsKey(strKey))
                                {
                                    slistMobileApp_Umsatz.Add(strKey, new AI_MobileApp_Umsatz(strFiliale, strJahr, strMonat, strTag, strStunde));
                                }

                                if (!slistMobileApp_Umsatz.ContainsKey(strKeyMandantFilial))
                                {
                                    slistMobileApp_Umsatz.Add(strKeyMandantFilial, new AI_MobileApp_Umsatz(strMandantFilial, strJahr, strMonat, strTag, strStunde));
                                }

                                slistMobileApp_Umsatz[strKey].addiereUmsatz(iMenge, dBetrag, dBetragMandant, bVorjahrDurchlauf);
                                slistMobileApp_Umsatz[strKeyMandantFilial].addiereUmsatz(iMenge, dBetrag, dBetragMandant, bVorjahrDurchlauf);

                                datBRM_UMS.HISSkip();
                            }
                        }
                    }
                }
            }

            #endregion
            #region VERKAUF und RÜCKNAHME

            else
            {
                // Without BRM_UMS, sales come from VERKAUF, returns from RCKNAHME and, optionally,
                // entries from VERKFEHL.
                using (DBDatei datVERKAUF = new DBDatei("VERKAUF"))
                {
                    if (datVERKAUF.isValid() && datVERKAUF.select("VERKDAT") == DBCode.__r4success)
                    {
                        for (int iDurchlauf = 1; iDurchlauf <= iDurchlaeufe; iDurchlauf++)
                        {
                            if (iDurchlauf == 1)
                            {
                                bVorjahrDurchlauf = false;
                                strDatumVon = dtDatumVon.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBis.ToString("yyyyMMdd");
                            }
                            else
                            {
                                bVorjahrDurchlauf = true;
                                strDatumVon = dtDatumVonVJ.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBisVJ.ToString("yyyyMMdd");
                            }

                            datVERKAUF.HISSeek(strDatumVon);
                            while (string.Compare(datVERKAUF.GetStr("JAHR") + datVERKAUF.GetStr("MONAT") + datVERKAUF.GetStr("TAG"), strDatumBis) <= 0 && !datVERKAUF.eof())
                            {
                                if (bWait)
                                {
                                    ermittleMobileApp_Umsatz_updateWaitForm(ref wait, ref iZaehlerDatei, iAnzahlDateienMax, ref strDateiLetzt, "VERKAUF", iDurchlaeufe, iDurchlauf, ref strDatumLetzt, datVERKAUF.GetStr("JAHR") + datVERKAUF.GetStr("MONAT") + datVERKAUF.GetStr("TAG"));
                                }

                                strFiliale = datVERKAUF.GetStr("FILIALE");

                                if (!listFilialen.Contains(strFiliale))
                                {
                                    datVERKAUF.HISSkip();
                                    continue;
                                }

                                // Ermittle aktuellen Umsatz-Zeitraum 

                                if (!getJahrMontagTagZuVJ(bVorjahrDurchlauf, iModus, ref slistJahrMonatTagZuVJ, datVERKAUF.GetStr("JAHR"), datVERKAUF.GetStr("MONAT"), datVERKAUF.GetStr("TAG"), ref strJahr, ref strMonat, ref strTag))
                                {
                                    datVERKAUF.HISSkip();
                                    continue;
                                }

                                if (iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                                {
                                    // The hour is the first two characters of ZEIT, trimmed; a
                                    // ZEIT shorter than two characters would make Substring throw.
                                    strStunde = datVERKAUF.GetStr("ZEIT").Substring(0, 2).Trim();
                                }

                                // VERKAUF supplies separate amounts for the branch (PREIS) and the
                                // combined figure (MPREIS).
                                dBetrag = datVERKAUF.GetDouble("PREIS");
                                dBetragMandant = datVERKAUF.GetDouble("MPREIS");

                                strKey = getKey(iModus, strFiliale, strJahr, strMonat, strTag, strStunde);
                                strKeyMandantFilial = getKey(iModus, strMandantFilial, strJahr, strMonat, strTag, strStunde);

                                if (!slistMobileApp_Umsatz.ContainsKey(strKey))
                                {
                                    slistMobileApp_Umsatz.Add(strKey, new AI_MobileApp_Umsatz(strFiliale, strJahr, strMonat, strTag, strStunde));
                                }

                                if (!slistMobileApp_Umsatz.ContainsKey(strKeyMandantFilial))
                                {
                                    slistMobileApp_Umsatz.Add(strKeyMandantFilial, new AI_MobileApp_Umsatz(strMandantFilial, strJahr, strMonat, strTag, strStunde));
                                }

                                // Each VERKAUF record counts as one sale with its amounts added as
                                // stored.
                                slistMobileApp_Umsatz[strKey].addiereUmsatz(1, dBetrag, dBetragMandant, bVorjahrDurchlauf);
                                slistMobileApp_Umsatz[strKeyMandantFilial].addiereUmsatz(1, dBetrag, dBetragMandant, bVorjahrDurchlauf);

                                datVERKAUF.HISSkip();
                            }
                        }
                    }
                }

                // Returns use the same walk as VERKAUF but subtract: count -1 and both amounts
                // negated.
                using (DBDatei datRCKNAHME = new DBDatei("RCKNAHME"))
                {
                    if (datRCKNAHME.isValid() && datRCKNAHME.select("RCKDAT") == DBCode.__r4success)
                    {
                        for (int iDurchlauf = 1; iDurchlauf <= iDurchlaeufe; iDurchlauf++)
                        {
                            if (iDurchlauf == 1)
                            {
                                bVorjahrDurchlauf = false;
                                strDatumVon = dtDatumVon.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBis.ToString("yyyyMMdd");
                            }
                            else
                            {
                                bVorjahrDurchlauf = true;
                                strDatumVon = dtDatumVonVJ.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBisVJ.ToString("yyyyMMdd");
                            }

                            datRCKNAHME.HISSeek(strDatumVon);
                            while (string.Compare(datRCKNAHME.GetStr("JAHR") + datRCKNAHME.GetStr("MONAT") + datRCKNAHME.GetStr("TAG"), strDatumBis) <= 0 && !datRCKNAHME.eof())
                            {
                                if (bWait)
                                {
                                    ermittleMobileApp_Umsatz_updateWaitForm(ref wait, ref iZaehlerDatei, iAnzahlDateienMax, ref strDateiLetzt, "RCKNAHME", iDurchlaeufe, iDurchlauf, ref strDatumLetzt, datRCKNAHME.GetStr("JAHR") + datRCKNAHME.GetStr("MONAT") + datRCKNAHME.GetStr("TAG"));
                                }

                                strFiliale = datRCKNAHME.GetStr("FILIALE");

                                if (!listFilialen.Contains(strFiliale))
                                {
                                    datRCKNAHME.HISSkip();
                                    continue;
                                }

                                if (!getJahrMontagTagZuVJ(bVorjahrDurchlauf, iModus, ref slistJahrMonatTagZuVJ, datRCKNAHME.GetStr("JAHR"), datRCKNAHME.GetStr("MONAT"), datRCKNAHME.GetStr("TAG"), ref strJahr, ref strMonat, ref strTag))
                                {
                                    datRCKNAHME.HISSkip();
                                    continue;
                                }

                                if (iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                                {
                                    strStunde = datRCKNAHME.GetStr("ZEIT").Substring(0, 2).Trim();
                                }

                                dBetrag = datRCKNAHME.GetDouble("PREIS");
                                dBetragMandant = datRCKNAHME.GetDouble("MPREIS");

                                strKey = getKey(iModus, strFiliale, strJahr, strMonat, strTag, strStunde);
                                strKeyMandantFilial = getKey(iModus, strMandantFilial, strJahr, strMonat, strTag, strStunde);

                                if (!slistMobileApp_Umsatz.ContainsKey(strKey))
                                {
                                    slistMobileApp_Umsatz.Add(strKey, new AI_MobileApp_Umsatz(strFiliale, strJahr, strMonat, strTag, strStunde));
                                }

                                if (!slistMobileApp_Umsatz.ContainsKey(strKeyMandantFilial))
                                {
                                    slistMobileApp_Umsatz.Add(strKeyMandantFilial, new AI_MobileApp_Umsatz(strMandantFilial, strJahr, strMonat, strTag, strStunde));
                                }

                                // Negating here means a return of 10.00 lowers the bucket's sum by
                                // 10.00 and its count by one.
                                slistMobileApp_Umsatz[strKey].addiereUmsatz(-1, -1 * dBetrag, -1 * dBetragMandant, bVorjahrDurchlauf);
                                slistMobileApp_Umsatz[strKeyMandantFilial].addiereUmsatz(-1, -1 * dBetrag, -1 * dBetragMandant, bVorjahrDurchlauf);

                                datRCKNAHME.HISSkip();
                            }
                        }
                    }
                }

                #region VERKFEHL

                // VERKFEHL is only read when requested, and only for records not yet booked.
                if (bVERKFEHL)
                {
                    using (DBDatei datVERKFEHL = new DBDatei("VERKFEHL"))
                    {
                        if (datVERKFEHL.isValid() && datVERKFEHL.select("VERKFEHL") == DBCode.__r4success)
                        {
                            for (int iDurchlauf = 1; iDurchlauf <= iDurchlaeufe; iDurchlauf++)
                            {
                                if (iDurchlauf == 1)
                                {
                                    bVorjahrDurchlauf = false;
                                    strDatumVon = dtDatumVon.ToString("yyyyMMdd");
                                    strDatumBis = dtDatumBis.ToString("yyyyMMdd");
                                }
                                else
                                {
                                    bVorjahrDurchlauf = true;
                                    strDatumVon = dtDatumVonVJ.ToString("yyyyMMdd");
                                    strDatumBis = dtDatumBisVJ.ToString("yyyyMMdd");
                                }

                                datVERKFEHL.HISSeek(strDatumVon);
                                while (string.Compare(datVERKFEHL.GetStr("JAHR") + datVERKFEHL.GetStr("MONAT") + datVERKFEHL.GetStr("TAG"), strDatumBis) <= 0 && !datVERKFEHL.eof())
                                {
                                    if (bWait)
                                    {
                                        ermittleMobileApp_Umsatz_updateWaitForm(ref wait, ref iZaehlerDatei, iAnzahlDateienMax, ref strDateiLetzt, "VERKFEHL", iDurchlaeufe, iDurchlauf, ref strDatumLetzt, datVERKFEHL.GetStr("JAHR") + datVERKFEHL.GetStr("MONAT") + datVERKFEHL.GetStr("TAG"));
                                    }

                                    strFiliale = datVERKFEHL.GetStr("FILIALE");

                                    // Skips records of other branches and those already booked,
                                    // marked by GEBUCHT or a non-blank BUCHDAT.
                                    if (!listFilialen.Contains(strFiliale) || datVERKFEHL.GetBool("GEBUCHT") || datVERKFEHL.GetTrim("BUCHDAT") != string.Empty)
                                    {
                                        datVERKFEHL.HISSkip();
                                        continue;
                                    }

                                    // Ermittle aktuellen Umsatz-Zeitraum 

                                    if (!getJahrMontagTagZuVJ(bVorjahrDurchlauf, iModus, ref slistJahrMonatTagZuVJ, datVERKFEHL.GetStr("JAHR"), datVERKFEHL.GetStr("MONAT"), datVERKFEHL.GetStr("TAG"), ref strJahr, ref strMonat, ref strTag))
                                    {
                                        datVERKFEHL.HISSkip();
                                        continue;
                                    }

                                    if (iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                                    {
                                        strStunde = datVERKFEHL.GetStr("ZEIT").Substring(0, 2).Trim();
                                    }

                                    dBetrag = datVERKFEHL.GetDouble("PREIS");
                                    dBetragMandant = datVERKFEHL.GetDouble("MPREIS");

                                    strKey = getKey(iModus, strFiliale, strJahr, strMonat, strTag, strStunde);
                                    strKeyMandantFilial = getKey(iModus, strMandantFilial, strJahr, strMonat, strTag, strStunde);

                                    if (!slistMobileApp_Umsatz.ContainsKey(strKey))
                                    {
                                        slistMobileApp_Umsatz.Add(strKey, new AI_MobileApp_Umsatz(strFiliale, strJahr, strMonat, strTag, strStunde));
                                    }

                                    if (!slistMobileApp_Umsatz.ContainsKey(strKeyMandantFilial))
                                    {
                                        slistMobileApp_Umsatz.Add(strKeyMandantFilial, new AI_MobileApp_Umsatz(strMandantFilial, strJahr, strMonat, strTag, strStunde));
                                    }

                                    // Records with VERSION 3 and RUECKNAHME set, or with FEHLER 4
                                    // or 5, are subtracted like returns; all other VERKFEHL
                                    // records are added like sales.
                                    if ((datVERKFEHL.GetInt("VERSION") == 3 && datVERKFEHL.GetBool("RUECKNAHME")) || (datVERKFEHL.GetInt("FEHLER") == 4 || datVERKFEHL.GetInt("FEHLER") == 5))
                                    {
                                        slistMobileApp_Umsatz[strKey].addiereUmsatz(-1, -1 * dBetrag, -1 * dBetragMandant, bVorjahrDurchlauf);
                                        slistMobileApp_Umsatz[strKeyMandantFilial].addiereUmsatz(-1, -1 * dBetrag, -1 * dBetragMandant, bVorjahrDurchlauf);
                                    }
                                    else
                                    {
                                        slistMobileApp_Umsatz[strKey].addiereUmsatz(1, dBetrag, dBetragMandant, bVorjahrDurchlauf);
                                        slistMobileApp_Umsatz[strKeyMandantFilial].addiereUmsatz(1, dBetrag, dBetragMandant, bVorjahrDurchlauf);
                                    }

                                    datVERKFEHL.HISSkip();
                                }
                            }
                        }
                    }
                }

                #endregion
            }

            #endregion
            #region VERKTEMP
            
            // VERKTEMP is read independently of the BRM_UMS choice and adds its records to the
            // same buckets.
            if (bVERKTEMP)
            {
                using (DBDatei datVERKTEMP = new DBDatei("VERKTEMP"))
                {
                    if (datVERKTEMP.isValid() && datVERKTEMP.select("VERKTDAT") == DBCode.__r4success)
                    {
                        for (int iDurchlauf = 1; iDurchlauf <= iDurchlaeufe; iDurchlauf++)
                        {
                            if (iDurchlauf == 1)
                            {
                                bVorjahrDurchlauf = false;
                                strDatumVon = dtDatumVon.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBis.ToString("yyyyMMdd");
                            }
                            else
                            {
                                bVorjahrDurchlauf = true;
                                strDatumVon = dtDatumVonVJ.ToString("yyyyMMdd");
                                strDatumBis = dtDatumBisVJ.ToString("yyyyMMdd");
                            }

                            datVERKTEMP.HISSeek(strDatumVon);
                            // VERKTEMP holds its date in one DATUM field, so the range test
                            // formats it as yyyyMMdd instead of concatenating JAHR, MONAT and TAG.
                            while (string.Compare(datVERKTEMP.GetDatum("DATUM").ToString("yyyyMMdd"), strDatumBis) <= 0 && !datVERKTEMP.eof())
                            {
                                if (bWait)
                                {
                                    ermittleMobileApp_Umsatz_updateWaitForm(ref wait, ref iZaehlerDatei, iAnzahlDateienMax, ref strDateiLetzt, "VERKTEMP", iDurchlaeufe, iDurchlauf, ref strDatumLetzt, datVERKTEMP.GetDatum("DATUM").ToString("yyyyMMdd"));
                                }

                                int iArt = datVERKTEMP.GetInt("Art");
                                strFiliale = datVERKTEMP.GetStr("FILIALE");

                                // Skips other branches, cancelled records (STORNIERT), records
                                // without a receipt number (blank BELEGNR) and records of Art 20,
                                // 21 or 22.
                                if (!listFilialen.Contains(strFiliale) || datVERKTEMP.GetBool("STORNIERT") || datVERKTEMP.GetTrim("BELEGNR") == string.Empty || iArt == 20 || iArt == 21 || iArt == 22)
                                {
                                    datVERKTEMP.HISSkip();
                                    continue;
                                }

                                // Ermittle aktuellen Umsatz-Zeitraum 

                                if (!getJahrMontagTagZuVJ(bVorjahrDurchlauf, iModus, ref slistJahrMonatTagZuVJ, datVERKTEMP.GetDatum("DATUM").ToString("yyyyMMdd"), ref strJahr, ref strMonat, ref strTag))
                                {
                                    datVERKTEMP.HISSkip();
                                    continue;
                                }

                                if (iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                                {
                                    strStunde = datVERKTEMP.GetStr("ZEIT").Substring(0, 2).Trim();
                                }

                                // The count comes from MENGE, with its sign as stored.
                                iMenge = datVERKTEMP.GetInt("MENGE");

                                if (iMenge == 0)
                                {
                                    if (datVERKTEMP.GetInt("Art") == (int)EVerkTempArt.Rueckgabe || datVERKTEMP.GetInt("Art") == (int)EVerkTempArt.Rueckkauf)
                                    {
                                        iMenge = -1;
                                    }
                                    else
                                    {
                                        iMenge = 1;
                                    }
                                }

                                // Both the branch amount and the combined amount take PREIS.
                                dBetrag = datVERKTEMP.GetDouble("PREIS");
                                dBetragMandant = datVERKTEMP.GetDouble("PREIS");

                                strKey = getKey(iModus, strFiliale, strJahr, strMonat, strTag, strStunde);
                                strKeyMandantFilial = getKey(iModus, strMandantFilial, strJahr, strMonat, strTag, strStunde);

                                if (!slistMobileApp_Umsatz.ContainsKey(strKey))
                                {
                                    slistMobileApp_Umsatz.Add(strKey, new AI_MobileApp_Umsatz(strFiliale, strJahr, strMonat, strTag, strStunde));
                                }

                                if (!slistMobileApp_Umsatz.ContainsKey(strKeyMandantFilial))
                                {
                                    slistMobileApp_Umsatz.Add(strKeyMandantFilial, new AI_MobileApp_Umsatz(strMandantFilial, strJahr, strMonat, strTag, strStunde));
                                }

                                slistMobileApp_Umsatz[strKey].addiereUmsatz(iMenge, dBetrag, dBetragMandant, bVorjahrDurchlauf);
                                slistMobileApp_Umsatz[strKeyMandantFilial].addiereUmsatz(iMenge, dBetrag, dBetragMandant, bVorjahrDurchlauf);

                                datVERKTEMP.HISSkip();
                            }
                        }
                    }
                }
            }

            #endregion

            #endregion

            // Keys sort as strings, so the list is ordered by time bucket and then by branch code;
            // it is empty when nothing matched.
            return slistMobileApp_Umsatz;
        }

        /// <summary>
        /// Splits a yyyyMMdd string at positions 0-4, 4-6 and 6-8; the string must be at least 8
        /// characters or Substring throws.
        /// </summary>
        private static bool getJahrMontagTagZuVJ(bool bVorjahr, EMobileApp_Umsatz_Modus iModus, ref SortedList<string, string> slistJahrMonatTagZuVJ, string strJahrMonatTagVJ, ref string strJahr, ref string strMonat, ref string strTag)
        {
            return getJahrMontagTagZuVJ(bVorjahr, iModus, ref slistJahrMonatTagZuVJ, strJahrMonatTagVJ.Substring(0, 4), strJahrMonatTagVJ.Substring(4, 2), strJahrMonatTagVJ.Substring(6, 2), ref strJahr, ref strMonat, ref strTag);
        }
        /// <summary>
        /// Resolves the bucket date for a record and says whether it should be counted. All three
        /// outputs are cleared first, so a mode without day leaves strTag empty. In the current
        /// pass the record's own date parts are copied through and the result is always true. In
        /// the comparison pass the yyyyMM or yyyyMMdd key is looked up in the offset map, and false
        /// means the record lies outside the paired range.
        /// </summary>
        private static bool getJahrMontagTagZuVJ(bool bVorjahr, EMobileApp_Umsatz_Modus iModus, ref SortedList<string, string> slistJahrMonatTagZuVJ, string strJahrVJ, string strMonatVJ, string strTagVJ, ref string strJahr, ref string strMonat, ref string strTag)
        {
            // Init
            strJahr = "";
            strMonat = "";
            strTag = "";
            
            if (bVorjahr)
            {
                // Ermittle aktuelles Datum zum Vorjahr-Datum
                string strJahrMonatTagKey = strJahrVJ + strMonatVJ;

                // The lookup key must have the same shape as the map built for the mode: yyyyMM
                // for Jahresumsatz, yyyyMMdd otherwise.
                if (iModus == EMobileApp_Umsatz_Modus.Monatsumsatz || iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                {
                    strJahrMonatTagKey += strTagVJ;
                }

                if (slistJahrMonatTagZuVJ.ContainsKey(strJahrMonatTagKey))
                {
                    // The mapped value is a current-period yyyyMM or yyyyMMdd string, so it is cut
                    // back into its parts at fixed positions.
                    strJahr = slistJahrMonatTagZuVJ[strJahrMonatTagKey].Substring(0, 4);
                    strMonat = slistJahrMonatTagZuVJ[strJahrMonatTagKey].Substring(4, 2);

                    if (iModus == EMobileApp_Umsatz_Modus.Monatsumsatz || iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                    {
                        strTag = slistJahrMonatTagZuVJ[strJahrMonatTagKey].Substring(6, 2);
                    }

                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                // Übernimm aktuelles Datum
                strJahr = strJahrVJ;
                strMonat = strMonatVJ;

                if (iModus == EMobileApp_Umsatz_Modus.Monatsumsatz || iModus == EMobileApp_Umsatz_Modus.Tagesumsatz)
                {
                    strTag = strTagVJ;
                }

                return true;
            }
        }

        /// <summary>
        /// Updates the wait form once per new file and per new date within a file, and returns
        /// immediately for repeated records of the same file and date. iZaehlerDatei, strDateiLetzt
        /// and strDatumLetzt are owned by the caller and persist across calls. strDatum must be
        /// yyyyMMdd.
        /// </summary>
        private static void ermittleMobileApp_Umsatz_updateWaitForm(ref AI_WaitForm wait, ref int iZaehlerDatei, int iAnzahlDateienMax, ref string strDateiLetzt, string strDatei, int iDurchlaufMax, int iDurchlauf, ref string strDatumLetzt, string strDatum)
        {
            if (strDatei == strDateiLetzt && strDatum == strDatumLetzt)
            {
                return;
            }

            // On a file change the bar jumps to the start of that file's share: floor(max / files)
            // * files done so far. With a maximum of 21 and 3 files, the second file starts at 7 *
            // 1 = 7. The file counter then increases and the last date is reset, so the first date
            // of the new file always steps.
            if (strDatei != strDateiLetzt)
            {
                wait.m_ProgressBar.Value = (int)Math.Floor((double) wait.m_ProgressBar.Maximum / (double) iAnzahlDateienMax) * iZaehlerDatei;
                iZaehlerDatei++;
                strDateiLetzt = strDatei;
                strDatumLetzt = "";
            }

            // Each new date advances the bar by one step of the range set in
            // ermittleMobileApp_Umsatz.
            if (strDatum != strDatumLetzt)
            {
                strDatumLetzt = strDatum;
                wait.stepIt();
            }

            // Meldung aufbereiten

            strDatum = string.Format("{0}.{1}.{2}", strDatum.Substring(6, 2), strDatum.Substring(4, 2), strDatum.Substring(0, 4));

            string strMeldungText = string.Format("Berechne Umsatzdaten: Datei {0}/{1}: {2}\r\nDatum: {3}", iZaehlerDatei, iAnzahlDateienMax, strDatei, strDatum);

            // With a comparison period the line break is followed by "Durchlauf n/2, ", so the
            // second line reads like "Durchlauf 2/2, Datum: ...".
            if (iDurchlaufMax > 1)
            {
                strMeldungText = strMeldungText.Replace("\r\n", string.Format("\r\nDurchlauf {0}/{1}, ", iDurchlauf, iDurchlaufMax));
            }

            wait.MeldText = strMeldungText; 
        }
    }
}
