/*
 * Writes a date-ranged sales-price log table (VKPROT) and reads it back to find an earlier
 * reference price. The instance path starts at schreibeVKProtokoll, which refuses to run while a
 * counter guard is taken. schreibeProtokoll then builds mandant, filiale and currency maps from
 * master data, opens five tables and walks the article table. It feeds branch prices (FIL_PREI)
 * and mandant-level group prices (MANPRGR, else PREISGRP) through schreibeVKProtokoll_DBF into
 * insertDS, which extends, cuts or appends rows. The static getAltPreisPAngV methods walk two
 * VKPROT cursors backwards, one on a branch series and one on the mandant summary series, to
 * rebuild the price history and pick an older price.
 */
#region Using directives
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using TaldeVik;
using MiroRo;

#endregion

namespace MiroRo
{
    /// <summary>
    /// One instance serves a logging run: its fields hold that run's maps, dates, table handles and
    /// current keys, while the getAltPreisPAngV methods are static and work only on their
    /// arguments.
    /// </summary>
    public class AI_VKProtokoll
    {
        /// <summary>
        /// Result codes of a run; schreibeVKProtokoll returns them cast to int, so 0 is success,
        /// the negatives are failures and -999 means no step assigned a code.
        /// </summary>
        public enum EAI_VKProtokoll_Fehlercode
        {
            UNBEKANNT = -999,
            OK = 0,
            FEHLER = -1,
            FEHLER_ZAEHLER = -2,
            FEHLER_OPENDBF = -3,
            FEHLER_SPEICHERN = -4,
        }

        #region DBF

        /// <summary>
        /// Table handles opened by openDBF during schreibeProtokoll and closed again by closeDBF
        /// when the run ends.
        /// </summary>
        private DBDatei m_ARTIKEL = null;
        private DBDatei m_PREISGRP = null;      // Preisgruppen
        private DBDatei m_MANPRGR = null;       // Preisgruppen mit Mandant (MANDSPGL)
        private DBDatei m_FIL_PREI = null;      // Filialpreise
        private DBDatei m_VKPROT = null;

        /// <summary>
        /// Starts true and is only ever combined with &amp;&amp;, so after one failed open on this
        /// instance every later openDBF call on it also reports failure without trying again.
        /// </summary>
        private bool    m_bOpenDBFOK = true;

        /// <summary>
        /// Filled in schreibeProtokoll from comma-separated ini values with empty entries removed;
        /// entries are not trimmed and are matched by exact string, so an empty currency is never
        /// on the list.
        /// </summary>
        private List<string> m_listBlacklist_Mandanten = new List<string>();
        private List<string> m_listBlacklist_Filialen = new List<string>();
        private List<string> m_listBlacklist_Waehrungen = new List<string>();


        // key = Mandant, Wert = Waehrung
        private SortedList<string, string> m_slistMandantWaehrung = new SortedList<string, string>();
        // key = Filiale, Wert = Mandant
        private SortedList<string, string> m_slistFilialeMandant = new SortedList<string, string>();
        // key = Mandant, Wert = {key = Filiale, Wert = Waehrung}
        private SortedList<string, SortedList<string, string>> m_slistMandantFilialeWaehrung = new SortedList<string, SortedList<string, string>>();
        /// <summary>
        /// Defaults kept when master data gives nothing else; the house currency is replaced only
        /// if the main mandant has a currency in m_slistMandantWaehrung.
        /// </summary>
        private string m_strHauptmandant = "01";
        private string m_strHauswaehrung = "EUR";

        /// <summary>
        /// Filiale number used for mandant-level rows instead of a real branch; read from the
        /// settings at the start of each run and compared against filiale numbers to tell summary
        /// rows from branch rows.
        /// </summary>
        private string m_strSumZeiFIL = "000";

        /// <summary>
        /// Filialen that received a FIL_PREI row for the current article; cleared per article so
        /// the fallback only writes rows for branches without their own price.
        /// </summary>
        private List<string> m_listFilialpreisOK = new List<string>();

        /// <summary>
        /// Set once per run; insertDS compares row end dates with the day and the two days before,
        /// and getAktivPreisNr compares action dates with m_dtDatum.
        /// </summary>
        private DateTime m_dtDatum;
        private string m_strDatum;
        private string m_strDatumVortag;
        private string m_strDatumVorVortag;

        /// <summary>
        /// Per-run cache from a PR_AKTIV action code to its resolved price number, never below 1,
        /// so each action is looked up once.
        /// </summary>
        private SortedList<string, int> m_slistPreisaktionPreisaktiv = new SortedList<string, int>();

        /// <summary>
        /// Reused across schreibeVKProtokoll_DBF calls so repeated calls for the same article load
        /// it only once; disposed when the run ends.
        /// </summary>
        private Artikel.AI_Artikel m_oArtikel = null;

        #endregion

        #region Variablen
        /// <summary>
        /// Keys of the record in progress; besides passing values along they feed the error
        /// messages, so after a failure they name the mandant, filiale and article last touched.
        /// </summary>
        private string m_strMandantNr = "";
        private string m_strFilialNr = "";
        private string m_strIArtNr = "";
        /// <summary>
        /// Empty means messages go to the default log of DBCode.Write_Prot.
        /// </summary>
        private string m_strProtokollDatei = "";

        private bool   m_bAutoModus = false;

        /// <summary>
        /// Holds exception text only when the article loop fails outside the per-article handler;
        /// appended to the error message in schreibeVKProtokoll.
        /// </summary>
        private string m_strException_Speichern = "";
        #endregion

        #region public

        /// <summary>
        /// Processes the whole article table: empty bounds disable both the start seek and the end
        /// check.
        /// </summary>
        public int schreibeVKProtokoll(bool bAutoModus, string strProtokollDatei)
        {
            return schreibeVKProtokoll(bAutoModus, strProtokollDatei, "", "");
        }

        /// <summary>
        /// Remembers mode and log file for schreibeProtokollDatei, then runs schreibeProtokoll only
        /// while the counter below is valid; message boxes appear only outside auto mode.
        /// </summary>
        public int schreibeVKProtokoll(bool bAutoModus, string strProtokollDatei, string strIArtNrVon, string strIArtNrBis)
        {
            m_bAutoModus = bAutoModus;
            m_strProtokollDatei = strProtokollDatei;

            schreibeProtokollDatei("Speicherung Protokoll VK-Preis - START", false);

            EAI_VKProtokoll_Fehlercode eFehler = EAI_VKProtokoll_Fehlercode.UNBEKANNT;
            try
            {
                // The counter serves as a run guard: when istGueltig is false the run is refused
                // with FEHLER_ZAEHLER and reported as already running.
                using (Misc.AI_Zaehler oZaehler = new Misc.AI_Zaehler(Misc.AI_Zaehler.ZAEHLER_ID.VKPROT_LOCK_VKP, true))
                {
                    if (oZaehler.istGueltig())
                    {
                        try
                        {
                            // Records who holds the guard in a file in the working directory so a
                            // refused run can name the user and machine; a failed write is ignored
                            // and does not stop the run.
                            using (var sw = new System.IO.StreamWriter("VKPreisProtokoll.lockinfo", false))
                            {
                                sw.WriteLine(System.Environment.UserName);
                                sw.WriteLine(System.Environment.UserDomainName + @"\" + System.Environment.MachineName);
                                sw.Close();
                            }
                        }
                        catch { }

                        eFehler = schreibeProtokoll(strIArtNrVon, strIArtNrBis);
                        if(eFehler != EAI_VKProtokoll_Fehlercode.OK)
                        {
                            string strMeldung = "Fehler bei Speichern\r\n";
                            // The mandant, filiale and article fields still hold the values of the
                            // last record processed, so the message points at where the run
                            // stopped.
                            strMeldung += string.Format("Mandant {0} Filiale {1} IArtNr {2}", this.m_strMandantNr, this.m_strFilialNr, this.m_strIArtNr);
                            if (m_strException_Speichern != string.Empty)
                            {
                                strMeldung += "\r\n" + m_strException_Speichern;
                            }
                            schreibeProtokollDatei(strMeldung, !m_bAutoModus);
                        }
                    }
                    else
                    {
                        eFehler = EAI_VKProtokoll_Fehlercode.FEHLER_ZAEHLER;

                        string strMeldung = "";
                        try
                        {
                            // Reads back the holder written by the running instance; a missing or
                            // unreadable file just leaves these lines out of the message.
                            if(System.IO.File.Exists("VKPreisProtokoll.lockinfo"))
                            {
                                using (var sr = new System.IO.StreamReader("VKPreisProtokoll.lockinfo"))
                                {
                                    strMeldung += "Benutzer: " + sr.ReadLine() + "\r\n";
                                    strMeldung += "Rechner: " + sr.ReadLine() + "\r\n";
                                    sr.Close();
                                }
                            }
                        }
                        catch { }

                        schreibeProtokollDatei("Funktion läuft bereits" + (strMeldung != string.Empty ? "\r\n" + strMeldung : ""), !m_bAutoModus);
                    }
                }
            }
            catch (Exception ex)
            {
                // In auto mode the exception is neither logged nor mapped, so the returned code is
                // whatever eFehler held, UNBEKANNT if it was thrown before schreibeProtokoll
                // returned.
                if (!bAutoModus)
                {
                    eFehler = EAI_VKProtokoll_Fehlercode.FEHLER;
                    schreibeProtokollDatei("Exception: " + ex.ToString(), !m_bAutoModus);
                }
            }

            schreibeProtokollDatei("Speicherung Protokoll VK-Preis - ENDE", false);

            return System.Convert.ToInt32(eFehler);
        } // schreibeVKProtokoll


        /// <summary>
        /// Builds the lookup maps, opens the tables, then writes VKPROT entries per article for
        /// branches and for mandant and price group over the inclusive article range; returns OK
        /// unless opening or the loop outside the per-article handler fails.
        /// </summary>
        private EAI_VKProtokoll_Fehlercode schreibeProtokoll(string strIArtNrVon, string strIArtNrBis)
        {
            DateTime dtAktuell = DateTime.Now;
            // For a run on day D the three strings become D, D-1 and D-2 in yyyyMMdd; the time of
            // day is dropped so all comparisons use whole days.
            m_dtDatum = dtAktuell.Date;
            this.m_strDatum = m_dtDatum.ToString("yyyyMMdd");
            this.m_strDatumVortag = ((DateTime)m_dtDatum.AddDays(-1)).ToString("yyyyMMdd");
            this.m_strDatumVorVortag = ((DateTime)m_dtDatum.AddDays(-2)).ToString("yyyyMMdd");

            // RemoveEmptyEntries drops blanks such as a trailing comma, but spaces around a name
            // stay part of the entry and then no longer match.
            this.m_listBlacklist_Mandanten = new List<string>(MiroRoNET.GetIniGlobal("VKProtokoll", "Blacklist_Mandanten", "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            this.m_listBlacklist_Filialen = new List<string>(MiroRoNET.GetIniGlobal("VKProtokoll", "Blacklist_Filialen", "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
            this.m_listBlacklist_Waehrungen = new List<string>(MiroRoNET.GetIniGlobal("VKProtokoll", "Blacklist_Waehrungen", "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));

            // key = Mandant, Wert = Waehrung
            foreach (Basisdaten.AI_Mandant oMandant in Basisdaten.AI_Mandant.getObjList())
            {
                // Mandants with a blank number or currency are left out and for a repeated number
                // the first one wins; a mandant missing here gets no summary rows and its filialen
                // are skipped.
                this.m_strMandantNr = oMandant.getNummer();
                if (this.m_strMandantNr.Trim() != string.Empty && oMandant.getWaehrung().Trim() != string.Empty && !this.m_slistMandantWaehrung.ContainsKey(this.m_strMandantNr))
                {
                    this.m_slistMandantWaehrung.Add(this.m_strMandantNr, oMandant.getWaehrung());
                }
            }
            // key = Filiale, Wert = Mandant
            this.m_strHauptmandant = Basisdaten.AI_Mandant.getHauptMandant();
            // The house currency comes from the main mandant; PREISGRP prices are only used
            // directly for mandants in that currency.
            if (m_slistMandantWaehrung.ContainsKey(m_strHauptmandant))
            {
                this.m_strHauswaehrung = m_slistMandantWaehrung[m_strHauptmandant];
            }
            this.m_strSumZeiFIL = Misc.AI_Einstellungen.SumZeiFIL();
            // key = Mandant, Wert = {key = Filiale, Wert = Waehrung}
            foreach (Basisdaten.AI_Filiale oFiliale in Basisdaten.AI_Filiale.getObjList())
            {
                // A filiale enters m_slistFilialeMandant only if its mandant has a currency; its
                // own currency goes into the nested map only when set and different from the
                // mandant's, which makes it eligible for fallback rows.
                this.m_strFilialNr = oFiliale.getNummer();
                this.m_strMandantNr = oFiliale.getMandant();
                if (this.m_strFilialNr.Trim() != string.Empty && this.m_strMandantNr.Trim() != string.Empty && m_slistMandantWaehrung.ContainsKey(m_strMandantNr)
                    && !this.m_slistFilialeMandant.ContainsKey(this.m_strFilialNr))
                {
                    this.m_slistFilialeMandant.Add(this.m_strFilialNr, this.m_strMandantNr);

                    if (oFiliale.getWaehrung().Trim() != string.Empty && oFiliale.getWaehrung() != m_slistMandantWaehrung[m_strMandantNr])
                    {
                        if (!m_slistMandantFilialeWaehrung.ContainsKey(this.m_strMandantNr))
                        {
                            m_slistMandantFilialeWaehrung.Add(this.m_strMandantNr, new SortedList<string, string>());
                        }
                        m_slistMandantFilialeWaehrung[this.m_strMandantNr].Add(this.m_strFilialNr, oFiliale.getWaehrung());
                    }
                }
            }

            // Dateien in openDBF oeffnen
            this.openDBF();
            // closeDBF skips handles left null when the && chain in openDBF stopped early, and
            // closes the ones already created.
            if (!this.m_bOpenDBFOK)
            {
                this.closeDBF();
                return EAI_VKProtokoll_Fehlercode.FEHLER_OPENDBF;
            }

            using (HISForm.Tools.AI_WaitForm oWaitForm = new HISForm.Tools.AI_WaitForm())
            {
                oWaitForm.NoEscape = true;
                oWaitForm.Text = "Speicherung Protokoll VK-Preis";
                // stepIt is called once per processed article against a range sized from the
                // record count of ARTIKEL.
                oWaitForm.setRange(1, m_ARTIKEL.recCount() + 1, 1);
                oWaitForm.Show();
                oWaitForm.BringToFront();
                try
                {
                    // Starts at the top, or where HISSeek leaves the start number; ARTIKEL was
                    // opened on the IARTNR index, so records come in article order.
                    m_ARTIKEL.HISTop();
                    if (strIArtNrVon != string.Empty)
                    {
                        m_ARTIKEL.HISSeek(strIArtNrVon);
                    }
                    while (!m_ARTIKEL.eof())
                    {
                        // Deleted records are passed over before the range check and without
                        // moving the progress bar.
                        if (m_ARTIKEL.deleted())
                        {
                            m_ARTIKEL.HISSkip();
                            continue;
                        }

                        this.m_strIArtNr = m_ARTIKEL.GetStr("IARTNR");
                        this.m_strMandantNr = "";
                        this.m_strFilialNr = "";
                        // The end bound is inclusive: the loop stops at the first article number
                        // that string.Compare puts after strIArtNrBis, which relies on the index
                        // order.
                        if (strIArtNrBis != string.Empty && string.Compare(this.m_strIArtNr, strIArtNrBis) > 0)
                        {
                            break;
                        }
                        oWaitForm.MeldText = this.m_strIArtNr;
                        oWaitForm.stepIt();

                        try
                        {
                            m_listFilialpreisOK.Clear();

                            // The seek result is not checked; the loop condition alone stops at
                            // the first record of another article, so an article without branch
                            // prices writes nothing here.
                            m_FIL_PREI.HISSeek(this.m_strIArtNr);
                            while (m_FIL_PREI.GetStr("IARTNR") == this.m_strIArtNr)
                            {
                                this.m_strFilialNr = m_FIL_PREI.GetStr("FILIALE");
                                // Branches unknown to the maps, or belonging to a mandant without
                                // currency, get no row.
                                if (this.m_slistFilialeMandant.ContainsKey(this.m_strFilialNr))
                                {
                                    this.m_strMandantNr = m_slistFilialeMandant[this.m_strFilialNr];
                                }
                                else
                                {
                                    m_FIL_PREI.HISSkip();
                                    continue;
                                }

                                schreibeVKProtokoll_DBF(this.m_strIArtNr, this.m_strMandantNr, this.m_strFilialNr, ref m_FIL_PREI, "FIL_PREI");

                                if (!m_listFilialpreisOK.Contains(this.m_strFilialNr))
                                {
                                    m_listFilialpreisOK.Add(this.m_strFilialNr);
                                }

                                m_FIL_PREI.HISSkip();
                            }

                            this.m_strIArtNr = m_ARTIKEL.GetStr("IARTNR");
                            // Summary rows use the summary filiale number; each mandant with a
                            // currency is visited in key order.
                            this.m_strFilialNr = m_strSumZeiFIL;
                            foreach (KeyValuePair<string, string> pair in m_slistMandantWaehrung)
                            {
                                this.m_strMandantNr = pair.Key;

                                // MANPRGR rows for mandant plus article take precedence; only when
                                // none exist does the mandant use the shared PREISGRP rows of the
                                // article, which are then written once for each such mandant.
                                if (m_MANPRGR.HISSeek(this.m_strMandantNr + this.m_strIArtNr) == DBCode.__r4success)
                                {
                                    while (m_MANPRGR.GetStr("MANDANT") == this.m_strMandantNr && m_MANPRGR.GetStr("IARTNR") == this.m_strIArtNr)
                                    {
                                        schreibeVKProtokoll_DBF(this.m_strIArtNr, this.m_strMandantNr, this.m_strFilialNr, ref m_MANPRGR, "MANPRGR");
                                        // Each group record also feeds the branches of this
                                        // mandant that have their own currency and no FIL_PREI row
                                        // for the article.
                                        schreibeVKProtokoll_FilialpreisFallback(this.m_strIArtNr, this.m_strMandantNr, ref m_MANPRGR, "MANPRGR");

                                        m_MANPRGR.HISSkip();
                                    }
                                }
                                else if (m_PREISGRP.HISSeek(this.m_strIArtNr) == DBCode.__r4success)
                                {
                                    while (m_PREISGRP.GetStr("IARTNR") == this.m_strIArtNr)
                                    {
                                        schreibeVKProtokoll_DBF(this.m_strIArtNr, this.m_strMandantNr, this.m_strFilialNr, ref m_PREISGRP, "PREISGRP");
                                        schreibeVKProtokoll_FilialpreisFallback(this.m_strIArtNr, this.m_strMandantNr, ref m_PREISGRP, "PREISGRP");

                                        m_PREISGRP.HISSkip();
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // A failure inside one article is logged and the loop continues with
                            // the next article.
                            string strMeldung = "Fehler bei Speichern\r\n";
                            strMeldung += string.Format("Mandant {0} Filiale {1} IArtNr {2}", this.m_strMandantNr, this.m_strFilialNr, this.m_strIArtNr);
                            strMeldung += "\r\n" + ex.ToString();
                            schreibeProtokollDatei(strMeldung, !m_bAutoModus);
                        }

                        m_ARTIKEL.HISSkip();
                    }
                }
                catch (Exception ex)
                {
                    // Failures outside the per-article handler, for example while moving through
                    // ARTIKEL, end the run; the text is kept for the message built in
                    // schreibeVKProtokoll.
                    m_strException_Speichern = ex.ToString();
                    return EAI_VKProtokoll_Fehlercode.FEHLER_SPEICHERN;
                }
                finally
                {
                    // Runs on success, break and failure alike: closes the tables and disposes the
                    // cached article.
                    oWaitForm.Close();

                    this.closeDBF();
                    if (m_oArtikel != null)
                    {
                        m_oArtikel.Dispose();
                    }
                }
            } // using form

            return EAI_VKProtokoll_Fehlercode.OK;
        } // schreibeProtokoll


        /// <summary>
        /// For each branch of the mandant with a different currency that got no FIL_PREI row for
        /// this article, writes a row from the same group record under the branch number; since
        /// that is not the summary number, schreibeVKProtokoll_DBF takes the price from the article
        /// instead of the record.
        /// </summary>
        private void schreibeVKProtokoll_FilialpreisFallback(string strIArtNr, string strMandantNr, ref DBDatei DBDATEI, string strDateiname)
        {
            if (m_slistMandantFilialeWaehrung.ContainsKey(strMandantNr))
            {
                string strFilialNr;
                foreach (KeyValuePair<string, string> pair in m_slistMandantFilialeWaehrung[strMandantNr])
                {
                    strFilialNr = pair.Key;
                    if (!m_listFilialpreisOK.Contains(strFilialNr))
                    {
                        schreibeVKProtokoll_DBF(strIArtNr, strMandantNr, strFilialNr, ref DBDATEI, strDateiname);
                    }
                }
            }
        } // schreibeVKProtokoll_FilialpreisFallback


        /// <summary>
        /// Opens the five tables in a fixed order; the &amp;&amp; chain stops at the first failure
        /// and leaves the remaining handles untouched.
        /// </summary>
        private bool openDBF()
        {
            m_bOpenDBFOK = m_bOpenDBFOK && openDBF(ref m_ARTIKEL, "ARTIKEL", "IARTNR");
            m_bOpenDBFOK = m_bOpenDBFOK && openDBF(ref m_PREISGRP, "PREISGRP", "PREISGRP");
            m_bOpenDBFOK = m_bOpenDBFOK && openDBF(ref m_MANPRGR, "MANPRGR", "MANPRGR");
            m_bOpenDBFOK = m_bOpenDBFOK && openDBF(ref m_FIL_PREI, "FIL_PREI", "FIL_PREI");
            m_bOpenDBFOK = m_bOpenDBFOK && openDBF(ref m_VKPROT, "VKPROT", "VKPROT");

            return m_bOpenDBFOK;
        } // openDBF


        /// <summary>
        /// Assigns the handle even when it turns out unusable, so the caller still has to close it;
        /// an empty index name skips index selection, and SetAutoAZ(false) is applied only to
        /// handles that opened with their index.
        /// </summary>
        private bool openDBF(ref DBDatei DBDATEI, string strDateiname, string strIndexname)
        {
            bool bRet = false;
            DBDATEI = new DBDatei(strDateiname);

            if (DBDATEI.isValid())
            {
                if (strIndexname == string.Empty || DBDATEI.select(strIndexname) == DBCode.__r4success)
                {
                    DBDATEI.SetAutoAZ(false);
                    bRet = true;
                }
            }

            return bRet;
        } // openDBF


        private void closeDBF()
        {
            closeDBF(ref m_ARTIKEL);
            closeDBF(ref m_PREISGRP);
            closeDBF(ref m_MANPRGR);
            closeDBF(ref m_FIL_PREI);
            closeDBF(ref m_VKPROT);
        } // closeDBF


        /// <summary>
        /// Closes only valid handles but disposes every non-null one; the field keeps its reference
        /// afterwards.
        /// </summary>
        private void closeDBF(ref DBDatei DBDATEI)
        {
            if (DBDATEI != null)
            {
                if (DBDATEI.isValid())
                {
                    DBDATEI.close();
                }
                DBDATEI.Dispose();
            }
        } // closeDBF


        /// <summary>
        /// Filters by blacklist, works out price and currency for one source record and passes them
        /// to insertDS. strMandantNr must be a key of m_slistMandantWaehrung, since the indexers
        /// below throw otherwise; callers pass mandants from that map or from
        /// m_slistFilialeMandant, which requires it.
        /// </summary>
        private void schreibeVKProtokoll_DBF(string strIArtNr, string strMandantNr, string strFilialNr, ref DBDatei DBDATEI, string strDateiname)
        {
            // The record is dropped if the mandant, the mandant's currency, the filiale, or the
            // filiale's own currency is blacklisted.
            if (m_listBlacklist_Mandanten.Contains(strMandantNr)
                || (m_slistMandantWaehrung.ContainsKey(strMandantNr) && m_listBlacklist_Waehrungen.Contains(m_slistMandantWaehrung[strMandantNr]))
                || m_listBlacklist_Filialen.Contains(strFilialNr)
                || (m_slistMandantFilialeWaehrung.ContainsKey(strMandantNr) && m_slistMandantFilialeWaehrung[strMandantNr].ContainsKey(strFilialNr)
                    && m_listBlacklist_Waehrungen.Contains(m_slistMandantFilialeWaehrung[strMandantNr][strFilialNr])))
            {
                return;
            }

            // A blank PR_AKTIV counts as price 1.
            string strPreisaktiv = DBDATEI.GetTrim("PR_AKTIV");
            if (strPreisaktiv == string.Empty)
            {
                strPreisaktiv = "1";
            }
            // GRUPPE is read untrimmed and becomes part of the VKPROT key.
            string strGruppe = DBDATEI.GetStr("GRUPPE");
            
            bool bDBF = true;
            // Record prices are used directly only for FIL_PREI rows and for summary rows; MANPRGR
            // or PREISGRP records written under a real branch number take their price from the
            // article.
            if (bDBF && strFilialNr != m_strSumZeiFIL && strDateiname != "FIL_PREI")
            {
                // bei MANPRGR- und PREISGRP-Eintraegen mit einer Filiale ungleich 000/999
                // wird der Preis ueber den Artikel ermittelt
                bDBF = false;
            }
            if (bDBF && strDateiname == "PREISGRP" && m_slistMandantWaehrung[strMandantNr] != m_strHauswaehrung)
            {
                // die Preise aus PREISGRP beziehen sich immer auf die Hauswaehrung und sind somit fuer
                // andere Waehrungen unbrauchbar
                bDBF = false;
            }

            double dVK = 0d;
            string strWaehrung = "";
            if (bDBF)
            {
                // Example: PR_AKTIV 2 reads MVK2 from MANPRGR or VK2 from PREISGRP and FIL_PREI;
                // an action code maps to the number getAktivPreisNr finds for the run date.
                int iPreisaktiv = this.getAktivPreisNr(strPreisaktiv); 

                switch (strDateiname)
                {
                    case "MANPRGR":
                        dVK = DBDATEI.GetDouble(string.Format("MVK{0}", iPreisaktiv));
                        strWaehrung = DBDATEI.GetStr("MWAEHRUNG");
                        break;

                    case "PREISGRP":
                        dVK = DBDATEI.GetDouble(string.Format("VK{0}", iPreisaktiv));
                        break;

                    case "FIL_PREI":
                        dVK = DBDATEI.GetDouble(string.Format("VK{0}", iPreisaktiv));
                        strWaehrung = DBDATEI.GetStr("WAEHRUNG");
                        break;
                }
                // A blank currency is taken from the branch's own currency when the row is for a
                // real branch in the nested map, otherwise from the mandant; PREISGRP rows always
                // land here because no currency is read for them.
                if (strWaehrung.Trim() == string.Empty)
                {
                    if (strFilialNr != m_strSumZeiFIL && m_slistMandantFilialeWaehrung.ContainsKey(strMandantNr) && m_slistMandantFilialeWaehrung[strMandantNr].ContainsKey(strFilialNr))
                    {
                        strWaehrung = m_slistMandantFilialeWaehrung[strMandantNr][strFilialNr];
                    }
                    else
                    {
                        strWaehrung = m_slistMandantWaehrung[strMandantNr];
                    }
                }
            }
            else
            {
                if (m_oArtikel == null)
                {
                    m_oArtikel = new MiroRo.Artikel.AI_Artikel();
                    m_oArtikel.loadWithIArtNr(strIArtNr);
                }
                else if (m_oArtikel.getIArtNr() != strIArtNr)
                {
                    m_oArtikel.loadWithIArtNr(strIArtNr);
                }
                if (m_oArtikel.istGueltig())
                {
                    int iInd = 0;
                    double[] darrVk;
                    // Branch rows ask for the price of the group on that branch; summary rows ask
                    // for the mandant price using the record's GRVON value.
                    if (strFilialNr != m_strSumZeiFIL)
                    {
                        iInd = m_oArtikel.getVkPreise(strFilialNr, strGruppe, m_dtDatum, out strWaehrung, out darrVk);
                    }
                    else
                    {
                        iInd = m_oArtikel.getVkPreiseMandant(strMandantNr, DBDATEI.GetInt("GRVON"), m_dtDatum, out strWaehrung, out darrVk);
                    }
                    // iInd is a 1-based index into the returned price array; 0 or less leaves dVK
                    // at 0, and an invalid article leaves dVK at 0 with an empty currency.
                    if (iInd > 0 && darrVk != null)
                    {
                        dVK = darrVk[iInd - 1];
                    }
                }
            }

            // The resolved currency is checked once more because it can differ from the entries
            // checked above; an empty currency is never on the list and passes.
            if (!m_listBlacklist_Waehrungen.Contains(strWaehrung))
            {
                insertDS(strIArtNr, strMandantNr, strFilialNr, strGruppe, dVK, strWaehrung);
            }
        } // schreibeVKProtokoll_DBF


        /// <summary>
        /// Maps PR_AKTIV to a price column number: 1, 2 and 3 pass through, any other value is
        /// treated as a price action code and resolved once per instance.
        /// </summary>
        private int getAktivPreisNr(string strPreisaktiv)
        {
            if(strPreisaktiv == "1" || strPreisaktiv == "2" || strPreisaktiv == "3")
            {
                return System.Convert.ToInt32(strPreisaktiv);
            }

            if(!m_slistPreisaktionPreisaktiv.ContainsKey(strPreisaktiv))
            {
                // The default 1 is stored before the lookup, so an invalid action, or one whose
                // price number is 0 or less, yields 1 and is not looked up again.
                int nOPreis = 1;
                m_slistPreisaktionPreisaktiv.Add(strPreisaktiv, nOPreis);

                using (MiroRo.Basisdaten.AI_Preisaktion oPA = MiroRo.Basisdaten.AI_Preisaktion.getObject(strPreisaktiv))
                {
                    if(oPA.istGueltig())
                    {
                        bool bAktion = false;
                        DateTime dtStartDatum = oPA.getStartdat().Date;
                        DateTime dtEndDatum = oPA.getEnddat().Date;
                        // Year 1 marks an unset date. With a start set the action runs from the
                        // start day through the end day, open-ended without an end; with only an
                        // end set it runs until that day. Example: start D-3 and no end is active,
                        // start D+1 uses the old price, and no dates at all is never active.
                        if(dtStartDatum.Year > 1)
                        {
                            bAktion = ( m_dtDatum == dtStartDatum || (m_dtDatum > dtStartDatum && (dtEndDatum.Year == 1 || m_dtDatum.Date <= dtEndDatum)) );
                        }
                        else if( dtEndDatum.Year > 1 && m_dtDatum <= dtEndDatum )
                        {
                            bAktion = true;
                        }
                        if(bAktion)
                        {
                            nOPreis = oPA.getPreis();
                        }
                        else
                        {
                            nOPreis = oPA.getAlt_Preis();
                        }

                        if (nOPreis <= 0)
                        {
                            nOPreis = 1;
                        }
                        m_slistPreisaktionPreisaktiv[strPreisaktiv] = nOPreis;
                    }
                }
            }
            return m_slistPreisaktionPreisaktiv[strPreisaktiv];
        }


        /// <summary>
        /// Keeps one date-ranged row per article, mandant, filiale and group: the same price
        /// extends the current row, a new price cuts the old row to yesterday and appends a row
        /// from today, and a second change on the same day overwrites today's row.
        /// </summary>
        private void insertDS(string strIArtNr, string strMandantNr, string strFilialNr, string strGruppe, double dVK, string strWaehrung)
        {
            bool bNeuDS = false;

            // Seeks the composite key with today's date; a hit means a row for today already
            // exists and needs at most a correction.
            if (m_VKPROT.HISSeek(strIArtNr + strMandantNr + strFilialNr + strGruppe + m_strDatum) == DBCode.__r4success)
            {
                // bereits aktueller Eintrag exisitiert
                if (m_VKPROT.GetDouble("VK") != dVK || m_VKPROT.GetStr("WAEHRUNG") != strWaehrung)
                {
                    if (m_VKPROT.GetStr("VONDATUM") == m_strDatum)
                    {
                        // Eintrag wurde heute angelegt und ist noch nicht abgelaufen
                        // Preisaenderung am gleichen Tag ist nur ueber Komponenten oder Schnittstelle moeglich - in diesem Fall nur VK aendern
                        if (m_VKPROT.HISLock())
                        {
                            m_VKPROT.Put("VK", dVK);
                            m_VKPROT.Put("WAEHRUNG", strWaehrung);
                            m_VKPROT.SchreibeAZ();

                            m_VKPROT.unlock();
                        }
                    }
                    else
                    {
                        bNeuDS = true;
                        if (m_VKPROT.HISLock())
                        {
                            // bisher gueltiges Datum auf Vortag setzen
                            m_VKPROT.Put("BISDATUM", m_strDatumVortag);
                            m_VKPROT.SchreibeAZ();

                            m_VKPROT.unlock();
                        }
                    }
                }
            }
            else
            {
                // VKPROT eintrag ist abgelaufen oder existiert nicht
                m_VKPROT.HISSkip(-1);    // vorhergehenden Aufbewahrungseintrag holen
                // Stepping back from the failed seek gives the newest earlier row; it only counts
                // if it belongs to the same article, mandant, filiale and group.
                bool bSkip = m_VKPROT.bof() || m_VKPROT.GetStr("IARTNR") != strIArtNr || m_VKPROT.GetStr("MANDANT") != strMandantNr
                            || m_VKPROT.GetStr("FILIALE") != strFilialNr || m_VKPROT.GetStr("GRUPPE") != strGruppe;
                if (!bSkip)
                {
                    // A row that ended yesterday or the day before, or today by an earlier run, is
                    // extended to today if the price and currency are unchanged. One missed daily
                    // run therefore does not break a period. A longer gap starts a new row.
                    if (m_VKPROT.GetStr("BISDATUM") == m_strDatumVortag || m_VKPROT.GetStr("BISDATUM") == m_strDatumVorVortag || m_VKPROT.GetStr("BISDATUM") == this.m_strDatum)
                    {
                        // vorherigen Eintrag verlaengern
                        if (m_VKPROT.GetDouble("VK") == dVK && m_VKPROT.GetStr("WAEHRUNG") == strWaehrung)
                        {
                            if (m_VKPROT.HISLock())
                            {
                                m_VKPROT.Put("BISDATUM", this.m_strDatum);
                                m_VKPROT.SchreibeAZ();
                                m_VKPROT.unlock();
                            }
                        }
                        else
                        {
                            bNeuDS = true;
                            // Only a row already extended to today needs cutting back, so the old
                            // and new rows do not both cover today; a row ending on an earlier day
                            // keeps its end date.
                            if (m_VKPROT.GetStr("BISDATUM") == this.m_strDatum && m_VKPROT.HISLock())
                            {
                                // bisher gueltiges Datum auf Vortag setzen
                                m_VKPROT.Put("BISDATUM", m_strDatumVortag);
                                m_VKPROT.SchreibeAZ();
                                m_VKPROT.unlock();
                            }
                        }
                    }
                    else
                    {
                        // A row that ended more than two days ago is left alone and a new period
                        // starts.
                        bNeuDS = true;
                    }
                }
                else
                {
                    bNeuDS = true;
                }
            }

            // New rows start and end today; later runs extend BISDATUM as long as price and
            // currency stay the same.
            if (bNeuDS && m_VKPROT.NeuAppend() == DBCode.__r4success)
            {
                m_VKPROT.HISLock();
                m_VKPROT.Put("IARTNR", strIArtNr);
                m_VKPROT.Put("MANDANT", strMandantNr);
                m_VKPROT.Put("FILIALE", strFilialNr);
                m_VKPROT.Put("GRUPPE", strGruppe);
                m_VKPROT.Put("VONDATUM", this.m_strDatum);
                m_VKPROT.Put("BISDATUM", this.m_strDatum);
                m_VKPROT.Put("VK", dVK);
                m_VKPROT.Put("WAEHRUNG", strWaehrung);
                m_VKPROT.SchreibeAZ();
                m_VKPROT.SchreibeAZ("ERF_AZ");
                m_VKPROT.unlock();
            }
        } // insertDS


        /// <summary>
        /// Writes to the run's own log file when one was given, otherwise to the default log; the
        /// message box is meant for interactive runs.
        /// </summary>
        private void schreibeProtokollDatei(string strText, bool bMessageBox)
        {
            if (this.m_strProtokollDatei != string.Empty)
            {
                DBCode.Write_Prot(strText, m_strProtokollDatei, true);
            }
            else
            {
                DBCode.Write_Prot(strText);
            }

            if (bMessageBox)
            {
                MessageBox.Show(strText, "Speicherung Protokoll VK-Preis", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        } // schreibeProtokollDatei

        #endregion

        #region Altpreis bei Ausweis PAngV ermitteln, DEB-1124

        // Vorsicht: mit true zurückgelieferter Altpreis ist nur korrekt, wenn zwischen der Aenderung des Verkaufspreises und dem Druck ein Tag dazwischen liegt! 
        public static bool getAltPreisPAngV(string strIArtNr, string strMandant, string strFilialNr, string strSumZeiFIL, string strGruppe, double dVKaktiv,
            string strVKAktivWaehrung, ref double dAltPreisPAngV)
        {
            // Uses two independent handles on VKPROT because the history walk moves a branch
            // cursor and a summary cursor separately; any exception yields false, and the empty
            // date passed on makes the overload use today.
            bool strRet = false;

            TaldeVik.DBDatei DBDATEI_VKPROT_FIL = null;
            TaldeVik.DBDatei DBDATEI_VKPROT_MAND = null;
            try
            {
                DBDATEI_VKPROT_FIL = new TaldeVik.DBDatei("VKPROT");
                DBDATEI_VKPROT_MAND = new TaldeVik.DBDatei("VKPROT");
                if (DBDATEI_VKPROT_FIL.select("VKPROT") == TaldeVik.DBCode.__r4success && DBDATEI_VKPROT_MAND.select("VKPROT") == TaldeVik.DBCode.__r4success)
                {
                    strRet = getAltPreisPAngV(ref DBDATEI_VKPROT_FIL, ref DBDATEI_VKPROT_MAND, "", strIArtNr, strMandant, strFilialNr, strSumZeiFIL, strGruppe, dVKaktiv, strVKAktivWaehrung, ref dAltPreisPAngV);
                }
            }
            catch { }
            finally
            {
                if (DBDATEI_VKPROT_FIL != null && DBDATEI_VKPROT_FIL.isValid())
                {
                    DBDATEI_VKPROT_FIL.close();
                }
                if (DBDATEI_VKPROT_MAND != null && DBDATEI_VKPROT_MAND.isValid())
                {
                    DBDATEI_VKPROT_MAND.close();
                }
            }

            return strRet;
        }
        
        /// <summary>
        /// Rebuilds the price history for one article, mandant, branch and group backwards from
        /// strDatum and sets dAltPreisPAngV to an earlier price. Returns false only when neither
        /// series has a row, and then hands back the active price. Both handles need the VKPROT
        /// index selected; their positions change.
        /// </summary>
        public static bool getAltPreisPAngV(ref TaldeVik.DBDatei VKPROT_FIL, ref TaldeVik.DBDatei VKPROT_MAND, string strDatum, string strIArtNr, string strMandant, string strFilialNr, string strSumZeiFIL, string strGruppe, double dVKaktiv,
            string strVKAktivWaehrung, ref double dAltPreisPAngV)
        {
            if(strDatum == null || strDatum == string.Empty)
            {
                strDatum = System.DateTime.Now.ToString("yyyyMMdd");
            }

            // Alias for whichever of the two handles supplies the current period; both are object
            // references, so stepping this one moves that handle too.
            TaldeVik.DBDatei DBDATEI_VKPROT_AKT;

            string strSkipVonMin = "";
            string strSkipWaehrung = "";

            // Positions the branch cursor on the row for the date, or on the newest earlier row of
            // the same series in the active currency; goBof marks that there is none.
            if (VKPROT_FIL.HISSeek(strIArtNr + strMandant + strFilialNr + strGruppe + strDatum) != TaldeVik.DBCode.__r4success)
            {
                VKPROT_FIL.HISSkip(-1);
                if(VKPROT_FIL.bof() || VKPROT_FIL.GetStr("IARTNR") != strIArtNr || VKPROT_FIL.GetStr("MANDANT") != strMandant || VKPROT_FIL.GetStr("FILIALE") != strFilialNr
                        || VKPROT_FIL.GetStr("GRUPPE") != strGruppe || VKPROT_FIL.GetStr("WAEHRUNG") != strVKAktivWaehrung)
                {
                    VKPROT_FIL.goBof();
                }
            }
            if (!VKPROT_FIL.bof())
            {
                strSkipVonMin = VKPROT_FIL.GetStr("BISDATUM");          // bei Kopie muss Kopierdatum uebergeben werden!
                strSkipWaehrung = VKPROT_FIL.GetStr("WAEHRUNG");
            }
            string strSkipBisMax = "";
            // The summary row must match the branch row's currency when a branch row exists,
            // otherwise the active currency, so the two series are not mixed across currencies.
            if (VKPROT_MAND.HISSeek(strIArtNr + strMandant + strSumZeiFIL + strGruppe + strDatum) != TaldeVik.DBCode.__r4success)
            {
                VKPROT_MAND.HISSkip(-1);
                if (VKPROT_MAND.bof() || VKPROT_MAND.GetStr("IARTNR") != strIArtNr || VKPROT_MAND.GetStr("MANDANT") != strMandant || VKPROT_MAND.GetStr("FILIALE") != strSumZeiFIL
                        || VKPROT_MAND.GetStr("GRUPPE") != strGruppe || (!VKPROT_FIL.bof() && VKPROT_MAND.GetStr("WAEHRUNG") != strSkipWaehrung)
                        || (VKPROT_FIL.bof() && VKPROT_MAND.GetStr("WAEHRUNG") != strVKAktivWaehrung))
                {
                    VKPROT_MAND.goBof();
                }
            }
            if (!VKPROT_MAND.bof())
            {
                strSkipBisMax = VKPROT_MAND.GetStr("BISDATUM");
                strSkipWaehrung = VKPROT_MAND.GetStr("WAEHRUNG");
            }

            if (VKPROT_FIL.bof() && VKPROT_MAND.bof())           
            {
                // keine Eintraege im Preisprotokoll
                dAltPreisPAngV = dVKaktiv;
                return false;
            }

            bool bFilialPreis = false;
            if (!VKPROT_FIL.bof())
            {
                // The series whose row ends later is current; on equal end dates the branch row
                // wins.
                if (VKPROT_MAND.bof() || string.Compare(strSkipVonMin, strSkipBisMax) >= 0)
                {
                    DBDATEI_VKPROT_AKT = VKPROT_FIL;
                    bFilialPreis = true;
                }
                else
                {
                    DBDATEI_VKPROT_AKT = VKPROT_MAND;
                }
            }
            else
            {
                DBDATEI_VKPROT_AKT = VKPROT_MAND;
            }

            SortedList<string, double> slistPreisaenderungen = new SortedList<string, double>();

            string strVonDatumVortag = "";
            double dAktuellerPreis = dVKaktiv;
            double dVorhergehenderPreis = DBDATEI_VKPROT_AKT.GetDouble("VK");
            // A logged price below the active one means the active price is a raise, so it is
            // returned unchanged.
            if (dVorhergehenderPreis < dAktuellerPreis)
            {
                // aktuelleren Preis aendern, z.B. Preisaktion mit anschliessend niedrigerem Normalpreis
                dAltPreisPAngV = dVKaktiv;
                return true;
            }

            string strVonDatumAktuell;

            // When the log already shows the active price, the start of that logged period becomes
            // the start of the current level.
            if (dVorhergehenderPreis == dAktuellerPreis)
            {
                // gleicher Preis wie vorher
                strVonDatumAktuell = getAltPreisPAngV_getVonDatum(ref DBDATEI_VKPROT_AKT, ref VKPROT_FIL, ref VKPROT_MAND, bFilialPreis, out strVonDatumVortag);
                // Steps back only when that start is the row's own VONDATUM; when it is the day
                // after a branch row ended, the summary row still covers the older days and is
                // kept.
                if(bFilialPreis || VKPROT_FIL.bof() || string.Compare(VKPROT_MAND.GetStr("VONDATUM"), VKPROT_FIL.GetStr("BISDATUM")) > 0)
                {
                    DBDATEI_VKPROT_AKT.HISSkip(-1);
                    // For a branch series, summary rows starting on or after the current start
                    // overlap branch periods already used and are stepped over.
                    if (bFilialPreis)
                    {
                        strSkipVonMin = DBDATEI_VKPROT_AKT.bof() ? "" : DBDATEI_VKPROT_AKT.GetStr("BISDATUM");
                        if (!VKPROT_MAND.bof())
                        {
                            while (!VKPROT_MAND.bof() && string.Compare(VKPROT_MAND.GetStr("VONDATUM"), strVonDatumAktuell) >= 0)
                            {
                                VKPROT_MAND.HISSkip(-1);
                            }
                            strSkipBisMax = VKPROT_MAND.bof() ? "" : VKPROT_MAND.GetStr("BISDATUM");
                        }
                    }
                    else
                    {
                        strSkipBisMax = DBDATEI_VKPROT_AKT.GetStr("BISDATUM");
                    }
                }
            }
            else
            {
                // When the log shows a higher price, the active price is treated as starting on
                // the query date.
                strVonDatumAktuell = strDatum;
            }
            string strVonDatumAktuellVortag = strVonDatumAktuell;

            // Maps each period start (yyyyMMdd) to its price; SortedList keeps the oldest first,
            // which both final passes rely on.
            slistPreisaenderungen.Add(strVonDatumAktuell, dVKaktiv);

            string strVonDatumTemp = "";
            string strVonDatumSonstiges = "";
            string strVonDatumPAV = "";
            string strVonDatumPAVVortag = "";
            int nInd = 0;

            // Walks the current series backwards period by period; getAltPreisPAngV_Skip may
            // switch between branch and summary series at each step.
            while (!DBDATEI_VKPROT_AKT.bof() && DBDATEI_VKPROT_AKT.GetStr("IARTNR") == strIArtNr && DBDATEI_VKPROT_AKT.GetStr("MANDANT") == strMandant && DBDATEI_VKPROT_AKT.GetStr("FILIALE") == (bFilialPreis ? strFilialNr : strSumZeiFIL)
                && DBDATEI_VKPROT_AKT.GetStr("GRUPPE") == strGruppe)
            {
                dVorhergehenderPreis = DBDATEI_VKPROT_AKT.GetDouble("VK");
                // A period with the same price as the level being built merges with it: its start
                // replaces the newer entry in the list.
                if (dVorhergehenderPreis == dAktuellerPreis)
                {
                    // gleicher Preis wie gerade eingetragen - kommt vorhergehender Preis nicht in Frage
                    if (strVonDatumTemp == strVonDatumAktuell)
                    {
                        // richtet sich an "eigenen Eintrag"
                        strVonDatumTemp = DBDATEI_VKPROT_AKT.GetStr("VONDATUM");

                        // VONDATUM must be an 8-digit yyyyMMdd value, otherwise parsing throws. A
                        // level starting on day S gets S-30 as the start of its 30-day window.
                        System.DateTime tDat = new System.DateTime(System.Convert.ToInt32(strVonDatumTemp.Substring(0, 4)), System.Convert.ToInt32(strVonDatumTemp.Substring(4, 2)), System.Convert.ToInt32(strVonDatumTemp.Substring(6, 2)));
                        tDat = tDat.AddDays(-30);
                        strVonDatumPAV = tDat.ToString("yyyyMMdd");
                        if (nInd == 1)
                        {
                            strVonDatumPAVVortag = strVonDatumTemp;
                            strVonDatumSonstiges = strVonDatumPAV;
                        }
                    }
                    slistPreisaenderungen.Remove(strVonDatumAktuell);
                    strVonDatumAktuellVortag = strVonDatumAktuell;

                    // naeheres Datum ermitteln
                    strVonDatumAktuell = getAltPreisPAngV_getVonDatum(ref DBDATEI_VKPROT_AKT, ref VKPROT_FIL, ref VKPROT_MAND, bFilialPreis, out strVonDatumVortag);

                    slistPreisaenderungen.Add(strVonDatumAktuell, dVorhergehenderPreis);
                }
                else
                {
                    bool bNeuesPreisniveau = false;
                    // A higher older price starts a new level only when the marker is unset or
                    // equals the start of the next newer period, so only unbroken runs of higher
                    // prices count; nInd counts these levels and the first one fixes
                    // strVonDatumPAVVortag and strVonDatumSonstiges.
                    if (dAktuellerPreis < dVorhergehenderPreis)
                    {
                        // Preis hoeher als aktuell

                        // Erster / aktuellster relevanter Preis nach der letzten Niedrigpreis-Aktion
                        if (strVonDatumTemp == string.Empty || strVonDatumTemp == strVonDatumAktuellVortag)
                        {
                            strVonDatumTemp = strVonDatumAktuell;

                            System.DateTime tDat = new System.DateTime(System.Convert.ToInt32(strVonDatumTemp.Substring(0, 4)), System.Convert.ToInt32(strVonDatumTemp.Substring(4, 2)), System.Convert.ToInt32(strVonDatumTemp.Substring(6, 2)));
                            tDat = tDat.AddDays(-30);
                            strVonDatumPAV = tDat.ToString("yyyyMMdd");
                            nInd++;
                            if (nInd == 1)
                            {
                                strVonDatumPAVVortag = strVonDatumTemp;
                                strVonDatumSonstiges = strVonDatumPAV;
                            }
                            bNeuesPreisniveau = true;
                        }
                    }

                    if (!bNeuesPreisniveau && strVonDatumAktuell == strDatum)
                    {
                        // Preisaenderungen wurden heute vorgenommen
                        break;
                    }

                    strVonDatumAktuellVortag = strVonDatumAktuell;
                    // naeheres Datum ermitteln
                    strVonDatumAktuell = getAltPreisPAngV_getVonDatum(ref DBDATEI_VKPROT_AKT, ref VKPROT_FIL, ref VKPROT_MAND, bFilialPreis, out strVonDatumVortag);

                    slistPreisaenderungen.Add(strVonDatumAktuell, dVorhergehenderPreis);
                    dAktuellerPreis = dVorhergehenderPreis;
                }

                // strVonDatumSonstiges is the window start of the first level found; once the
                // boundary just left lies on or before it, older periods cannot change the result.
                if (strVonDatumTemp != string.Empty && strVonDatumTemp != strVonDatumAktuellVortag && string.Compare(strVonDatumAktuellVortag, strVonDatumSonstiges) <= 0)
                {
                    // Schleife kann abgebrochen werden, da der Beginn des "alten" Preisniveaus 
                    // nicht mehr ermittelt werden kann (Ende der DB/Filiale)
                    break;
                }

                // Moves to the next older period and chooses which series supplies it.
                getAltPreisPAngV_Skip(ref DBDATEI_VKPROT_AKT, ref VKPROT_FIL, ref VKPROT_MAND, ref bFilialPreis, strVonDatumAktuell, strVonDatumVortag, strIArtNr, strMandant, strFilialNr, strSumZeiFIL, strGruppe);
            }

            if (nInd == 0)
            {
                // kein Hinweis bzgl vorhandener vorhergehender Preise gefunden -> aktuellen Preis verwenden
                dAltPreisPAngV = dVKaktiv;
            }
            else if (nInd == 1 || string.Compare(strVonDatumTemp, strVonDatumPAV) > 0)
            {
                // eine Preisaenderung oder eine Preisaenderung innerhalb der Frist fuer die PAngV 
                foreach (KeyValuePair<string, double> pair in slistPreisaenderungen)
                {
                    // Entries on or after the first level's start are not used; before that, the
                    // oldest entry reached sets the value and each later one can only lower it.
                    // Example: D-40:12, D-20:10, D-5:8 with strVonDatumPAVVortag at D-5 gives 12,
                    // then 10.
                    if (string.Compare(pair.Key, strVonDatumPAVVortag) >= 0)
                    {
                        // bei Preisaenderungen am selben Tag Hoechstpreis des Tages im letzten Zeitraum ansetzen
                        break;
                    }

                    if (pair.Key == strVonDatumAktuell)
                    {
                        // Hoechstpreis des letzten Tages im letzten Zeitraum ansetzen
                        dAltPreisPAngV = pair.Value;
                    }
                    else
                    {
                        dAltPreisPAngV = System.Math.Min(dAltPreisPAngV, pair.Value);
                    }
                }
            }
            else
            {
                // eine / hoechsten Preis Insgesamt innerhalb der Frist verwenden
                foreach (KeyValuePair<string, double> pair in slistPreisaenderungen)
                {
                    // Takes the price of the last entry that starts before strVonDatumTemp in date
                    // order.
                    if (string.Compare(pair.Key, strVonDatumTemp) >= 0)
                    {
                        break;
                    }
                    dAltPreisPAngV = pair.Value;
                }
            }

            return true;
        }

        /// <summary>
        /// Returns the start of the current period and, via strVonDatumVortag, the day before it. A
        /// summary period that began before the branch row ended only counts from the day after
        /// that end. Example: a branch row ending D-10 under a summary row from D-30 gives D-9 and
        /// D-10.
        /// </summary>
        private static string getAltPreisPAngV_getVonDatum(ref TaldeVik.DBDatei DBDATEI_VKPROT_AKT, ref TaldeVik.DBDatei DBDATEI_VKPROT_FIL, ref TaldeVik.DBDatei DBDATEI_VKPROT_MAND, bool bFilialPreis, out string strVonDatumVortag)
        {
            string strVonDatumAktuell;

            string strSkipVonMin = DBDATEI_VKPROT_FIL.bof() ? "" : DBDATEI_VKPROT_FIL.GetStr("BISDATUM");
            string strSkipBisMax = DBDATEI_VKPROT_MAND.bof() ? "" : DBDATEI_VKPROT_MAND.GetStr("BISDATUM");
            if (bFilialPreis || DBDATEI_VKPROT_FIL.bof() || (!DBDATEI_VKPROT_MAND.bof() && string.Compare(DBDATEI_VKPROT_MAND.GetStr("VONDATUM"), strSkipVonMin) > 0))
            {
                strVonDatumAktuell = DBDATEI_VKPROT_AKT.GetStr("VONDATUM");
            }
            else
            {
                DateTime tDat = new System.DateTime(System.Convert.ToInt32(strSkipVonMin.Substring(0, 4)), System.Convert.ToInt32(strSkipVonMin.Substring(4, 2)), System.Convert.ToInt32(strSkipVonMin.Substring(6, 2)));
                tDat = tDat.AddDays(1);
                strVonDatumAktuell = tDat.ToString("yyyyMMdd");
            }

            DateTime tDatIn = new System.DateTime(System.Convert.ToInt32(strVonDatumAktuell.Substring(0, 4)), System.Convert.ToInt32(strVonDatumAktuell.Substring(4, 2)), System.Convert.ToInt32(strVonDatumAktuell.Substring(6, 2)));
            tDatIn = tDatIn.AddDays(-1);
            strVonDatumVortag = tDatIn.ToString("yyyyMMdd");

            return strVonDatumAktuell;
        }

        /// <summary>
        /// Advances the walk: the current row is left only once its own start has been reached, and
        /// the series whose row ends later, capped at the day before the current start, supplies
        /// the next period, with branch rows winning ties.
        /// </summary>
        private static void getAltPreisPAngV_Skip(ref TaldeVik.DBDatei DBDATEI_VKPROT_AKT, ref TaldeVik.DBDatei DBDATEI_VKPROT_FIL, ref TaldeVik.DBDatei DBDATEI_VKPROT_MAND, ref bool bFilialPreis, string strVonDatum, string strVonDatumVortag, string strIArtNr, string strMandant, string strFilialNr, string strSumZeiFIL, string strGruppe)
        {
            if (strVonDatum == DBDATEI_VKPROT_AKT.GetStr("VONDATUM"))
            {
                DBDATEI_VKPROT_AKT.HISSkip(-1);
                if (DBDATEI_VKPROT_AKT.bof() || DBDATEI_VKPROT_AKT.GetStr("IARTNR") != strIArtNr || DBDATEI_VKPROT_AKT.GetStr("MANDANT") != strMandant || DBDATEI_VKPROT_AKT.GetStr("FILIALE") != (bFilialPreis ? strFilialNr : strSumZeiFIL)
                    || DBDATEI_VKPROT_AKT.GetStr("GRUPPE") != strGruppe)
                {
                    DBDATEI_VKPROT_AKT.goBof();
                }
            }

            // Only for a branch series: summary rows starting on or after the current start
            // overlap branch periods already used.
            if (bFilialPreis && !DBDATEI_VKPROT_MAND.bof())
            {
                while (!DBDATEI_VKPROT_MAND.bof() && DBDATEI_VKPROT_MAND.GetStr("IARTNR") == strIArtNr && DBDATEI_VKPROT_MAND.GetStr("MANDANT") == strMandant && DBDATEI_VKPROT_MAND.GetStr("FILIALE") == strSumZeiFIL
                    && DBDATEI_VKPROT_MAND.GetStr("GRUPPE") == strGruppe && string.Compare(DBDATEI_VKPROT_MAND.GetStr("VONDATUM"), strVonDatum) >= 0)
                {
                    DBDATEI_VKPROT_MAND.HISSkip(-1);
                }
                if (DBDATEI_VKPROT_MAND.bof() || DBDATEI_VKPROT_MAND.GetStr("IARTNR") != strIArtNr || DBDATEI_VKPROT_MAND.GetStr("MANDANT") != strMandant || DBDATEI_VKPROT_MAND.GetStr("FILIALE") != strSumZeiFIL
                    || DBDATEI_VKPROT_MAND.GetStr("GRUPPE") != strGruppe)
                {
                    DBDATEI_VKPROT_MAND.goBof();
                }
            }

            // Caps both end dates at the day before the current start, so a row that continues
            // into the period just handled competes only with its remaining part; an empty value
            // marks a missing row.
            string strSkipBisMin = !DBDATEI_VKPROT_FIL.bof() ? DBDATEI_VKPROT_FIL.GetStr("BISDATUM") : "";
            strSkipBisMin = string.Compare(strSkipBisMin, strVonDatumVortag) <= 0 ? strSkipBisMin : strVonDatumVortag;
            string strSkipBisMax = !DBDATEI_VKPROT_MAND.bof() ? DBDATEI_VKPROT_MAND.GetStr("BISDATUM") : "";
            strSkipBisMax = string.Compare(strSkipBisMax, strVonDatumVortag) <= 0 ? strSkipBisMax : strVonDatumVortag;

            if (!DBDATEI_VKPROT_FIL.bof())
            {
                if (DBDATEI_VKPROT_MAND.bof() || string.Compare(strSkipBisMin, strSkipBisMax) >= 0)
                {
                    DBDATEI_VKPROT_AKT = DBDATEI_VKPROT_FIL;
                    bFilialPreis = true;
                    return;
                }
            }
            DBDATEI_VKPROT_AKT = DBDATEI_VKPROT_MAND;
            bFilialPreis = false;
        }

        #endregion
    } // AI_VKProtokoll
}
