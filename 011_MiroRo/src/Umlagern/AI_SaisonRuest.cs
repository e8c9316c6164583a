/*
 * Records goods picked for seasonal restocking against open stock transfer requests, grouped into
 * one picking run per ID. addAufnahme parses article and size, finds an open request position in
 * WV_POS whose header in WV_KOPF ships from the given store, raises its actual quantity by one,
 * books the piece through AI_Umlager, appends a RUESTANF row under the run ID and optionally
 * prints a label. druckeLieferscheine groups the run's RUESTANF rows by article and transfer
 * number, updates header status and prints delivery notes, and loescheAufnahmen deletes the run's
 * rows. The three table handles are created and opened when a method first needs them, stay open
 * between calls, and are closed by reset or disposed by Dispose. seekIt positions RUESTANF at the
 * current ID and is what loading, counting, printing and deleting start from.
 */
namespace MiroRo.Umlagern
{
    using System;
    using System.Collections;
    using TaldeVik;
    using MiroRo;
    using MiroRo.Basisdaten;
    using MiroRo.Misc;
    using MiroRo.Umlagern;

    /// <summary>
    /// A picking run is identified by m_iId alone; its rows in RUESTANF share that ID and are
    /// numbered by LFD_NR.
    /// </summary>
    public class AI_SaisonRuest : AI_Modell
    {
        // Fields
        protected int m_iId;
        /// <summary>
        /// Read once in the constructor; when true, a successful addAufnahme returns 0 without
        /// printing a label.
        /// </summary>
        private bool m_bOhneEtikett;
        /// <summary>
        /// Handles stay null until a method needs the table; each caller checks for null and for an
        /// open file before use.
        /// </summary>
        protected DBDatei m_RUESTANF;
        protected DBDatei m_WV_POS;
        protected DBDatei m_WV_KOPF;

        // Methods
        public AI_SaisonRuest()
        {
            // reset only closes tables, so on a fresh object it has nothing to close.
            this.reset();
            this.m_iId = AI_Einstellungen.Station;
            // Only the INI value 1 turns label printing off; any other value leaves it on.
            this.m_bOhneEtikett = MiroRoNET.GetIniApp("Ruesten", "OhneEtikett", 0) == 1;
        }

        /// <summary>
        /// Runs the parameterless constructor first, so the station ID it set is overwritten here.
        /// The object is marked persistent only if RUESTANF holds rows for this ID.
        /// </summary>
        public AI_SaisonRuest(int iID) : this()
        {
            this.m_iId = iID;
            if (this.load())
            {
                this.m_bIstPersistent = true;
            }
        }

        ~AI_SaisonRuest()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Tables are closed and disposed only on an explicit Dispose; the finalizer path skips
        /// them and goes straight to the base class.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!this.m_bDisposed && disposing)
            {
                this.closeDateien();
                if (this.m_RUESTANF != null)
                {
                    this.m_RUESTANF.Dispose();
                    this.m_RUESTANF = null;
                }
                if (this.m_WV_KOPF != null)
                {
                    this.m_WV_KOPF.Dispose();
                    this.m_WV_KOPF = null;
                }
                if (this.m_WV_POS != null)
                {
                    this.m_WV_POS.Dispose();
                    this.m_WV_POS = null;
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// reset does not touch m_iId, but the ID is saved and restored around it anyway. The flag
        /// is only ever set to true here, so a failed seek returns whatever value it already had.
        /// </summary>
        public bool load()
        {
            int iID = this.m_iId;
            if (this.istPersistent(false) || (this.m_iId > 0))
            {
                this.reset();
            }
            this.m_iId = iID;
            if (this.seekIt(true) == DBCode.__r4success)
            {
                this.m_bIstPersistent = true;
            }
            return this.m_bIstPersistent;
        }

        /// <summary>
        /// With bRefresh an ID of 0 or less returns false without touching the database; otherwise
        /// load reseeks RUESTANF.
        /// </summary>
        public override bool istPersistent(bool bRefresh)
        {
            if (bRefresh)
            {
                return ((this.m_iId > 0) && this.load());
            }
            return this.istGueltig();
        }

        public override void closeDateien()
        {
            if ((this.m_RUESTANF != null) && this.m_RUESTANF.isValid())
            {
                this.m_RUESTANF.close();
            }
            if ((this.m_WV_KOPF != null) && this.m_WV_KOPF.isValid())
            {
                this.m_WV_KOPF.close();
            }
            if ((this.m_WV_POS != null) && this.m_WV_POS.isValid())
            {
                this.m_WV_POS.close();
            }
        }

        public void reset()
        {
            this.closeDateien();
        }

        public int getId()
        {
            return this.getId(false);
        }

        public int getId(bool bRefresh)
        {
            return this.m_iId;
        }

        /// <summary>
        /// Two passes: the first skips requests destined for this site's own store, and only if it
        /// matched nothing (result 1) does the second take any destination. Results: 0 done, 1 no
        /// matching request, 2 append failed, 3 label failed, 5 booking failed, 0x63 non-numeric
        /// input.
        /// </summary>
        public int addAufnahme(string strLager, string strIArtNr, string strGroesse, ref string strAnFil)
        {
            int iErgebnis = this.addAufnahme(strLager, strIArtNr, strGroesse, false, ref strAnFil);
            if (iErgebnis == 1)
            {
                iErgebnis = this.addAufnahme(strLager, strIArtNr, strGroesse, true, ref strAnFil);
            }
            return iErgebnis;
        }

        /// <summary>
        /// strAnFil is cleared first and filled only when a request position was actually
        /// increased.
        /// </summary>
        private int addAufnahme(string strLager, string strIArtNr, string strGroesse, bool bMitLager, ref string strAnFil)
        {
            strAnFil = string.Empty;
            if (this.m_RUESTANF == null)
            {
                this.m_RUESTANF = new DBDatei();
            }
            if (!this.m_RUESTANF.isValid())
            {
                this.m_RUESTANF.OpenDatei("RUESTANF");
            }
            this.m_RUESTANF.select("RUESTANF");
            if (this.m_WV_POS == null)
            {
                this.m_WV_POS = new DBDatei();
            }
            if (!this.m_WV_POS.isValid())
            {
                this.m_WV_POS.OpenDatei("WV_POS");
            }
            // WV_POS is searched here through the WV_GRDAT tag, which is keyed by article and
            // size, unlike druckeLieferscheine, which selects WV_POS.
            this.m_WV_POS.select("WV_GRDAT");
            if (this.m_WV_KOPF == null)
            {
                this.m_WV_KOPF = new DBDatei();
            }
            if (!this.m_WV_KOPF.isValid())
            {
                this.m_WV_KOPF.OpenDatei("WV_KOPF");
            }
            this.m_WV_KOPF.select("WV_KOPF");
            int iIArtNr = 0;
            int iGroesse = 1;
            try
            {
                iIArtNr = Convert.ToInt32(strIArtNr);
                iGroesse = Convert.ToInt32(strGroesse);
                // strLager is converted only to reject non-numeric input; the string itself is
                // what is compared with VONFIL.
                Convert.ToInt32(strLager);
            }
            catch (Exception)
            {
                return 0x63;
            }
            string strStandortLager = null;
            // A null strStandortLager means the location store filter is off. With it off, a
            // request is taken whatever its ANFIL.
            if (!bMitLager)
            {
                strStandortLager = this.getStandortLager();
            }
            int iErgebnis = 1;
            bool bMengeErhoeht = false;
            // Builds a key format from the field widths; with IARTNR width 6 and GROESSE width 2
            // it becomes "{0:D06}{1:D02}", so article 123 size 4 seeks "00012304".
            string strFormatPos = string.Format("{{0:D0{0}}}{{1:D0{1}}}", this.m_WV_POS.GetFeldLen("IARTNR"), this.m_WV_POS.GetFeldLen("GROESSE"));
            this.m_WV_POS.HISSeek(string.Format(strFormatPos, iIArtNr, iGroesse));
            // Walks consecutive positions for exactly this article and size; the first row with a
            // different article or size, or end of file, ends the loop.
            while (!(this.m_WV_POS.eof() || ((iIArtNr != this.m_WV_POS.GetInt("IARTNR")) || (iGroesse != this.m_WV_POS.GetInt("Groesse")))))
            {
                // A position with a full completion date stops the whole scan, so positions sorted
                // after it are not examined.
                if (this.m_WV_POS.GetDatum2("ERLEDIGT").Trim().Length >= 8)
                {
                    break;
                }
                // The header key is the article string from the position followed by its transfer
                // number, read as stored rather than reformatted.
                if (this.m_WV_KOPF.HISSeek(this.m_WV_POS.GetStr("IARTNR") + this.m_WV_POS.GetStr("VERSCHI_NR")) == DBDatei.SUCCESS)
                {
                    if ((strStandortLager == null) || (strStandortLager != this.m_WV_KOPF.GetStr("ANFIL")))
                    {
                        string strVonFil = this.m_WV_KOPF.GetStr("VONFIL");
                        string strArt = this.m_WV_KOPF.GetStr("ART");
                        // Only transfer requests (ArtAnforder) shipping from the given store
                        // count, and only if the position can be locked; otherwise the loop moves
                        // to the next position.
                        if ((strVonFil == strLager) && (strArt == AI_Umlager.ArtAnforder) && this.m_WV_POS.HISLock())
                        {
                            // A position already at or above its target quantity is flushed and
                            // unlocked unchanged and the scan continues. Example: MENGE_SOLL 3,
                            // MENGE_IST 2 becomes 3 and ERLEDIGT is stamped.
                            if (this.m_WV_POS.GetInt("MENGE_SOLL") > this.m_WV_POS.GetInt("MENGE_IST"))
                            {
                                bMengeErhoeht = true;
                                int iMengeIst = this.m_WV_POS.GetInt("MENGE_IST") + 1;
                                this.m_WV_POS.Put("MENGE_IST", iMengeIst);
                                if (iMengeIst >= this.m_WV_POS.GetInt("MENGE_SOLL"))
                                {
                                    this.m_WV_POS.PutDatum("ERLEDIGT");
                                }
                            }
                            this.m_WV_POS.flush();
                            this.m_WV_POS.unlock();
                            // Everything below runs once for the first position that was increased
                            // and then ends the scan, so one call books at most one piece.
                            if (bMengeErhoeht)
                            {
                                strAnFil = this.m_WV_KOPF.GetStr("ANFIL");
                                using (AI_Umlager umlager = new AI_Umlager())
                                {
                                    int maxGroesse = AI_Einstellungen.MaxGroesse;
                                    ArrayList alMenge = new ArrayList();
                                    // Quantity vector with one slot per size; size 3 with
                                    // MaxGroesse 10 gives 0,0,1,0,0,0,0,0,0,0. A size outside
                                    // 1..MaxGroesse gives all zeros.
                                    for (int iGroessenIndex = 0; iGroessenIndex < maxGroesse; iGroessenIndex++)
                                    {
                                        if (iGroessenIndex == (iGroesse - 1))
                                        {
                                            alMenge.Add(1);
                                        }
                                        else
                                        {
                                            alMenge.Add(0);
                                        }
                                    }
                                    // If booking fails the position increment has already been
                                    // flushed, and no RUESTANF row is written.
                                    if (!umlager.VerbuchArtdat(strIArtNr, strVonFil, strAnFil, alMenge, false))
                                    {
                                        return 5;
                                    }
                                }
                                int iLfdNr = 1;
                                string strFormatId = string.Format("{{0:D0{0}}}", this.m_RUESTANF.GetFeldLen("ID"));
                                int iId = this.getId();
                                // Finds the last row of this run: seek the next ID, step back one.
                                // If run 7 has LFD_NR 1 and 2, the step back lands on LFD_NR 2 and
                                // the new row gets 3; if the row reached belongs to another ID,
                                // numbering starts at 1.
                                this.m_RUESTANF.HISSeek(string.Format(strFormatId, iId + 1));
                                if ((this.m_RUESTANF.HISSkip(-1) == DBDatei.SUCCESS) && (iId == this.m_RUESTANF.GetInt("ID")))
                                {
                                    iLfdNr = this.m_RUESTANF.GetInt("LFD_NR") + 1;
                                }
                                if (this.m_RUESTANF.NeuAppend() != DBDatei.SUCCESS)
                                {
                                    return 2;
                                }
                                this.m_RUESTANF.PutZero("ID", iId);
                                this.m_RUESTANF.PutZero("LFD_NR", iLfdNr);
                                this.m_RUESTANF.PutZero("IARTNR", iIArtNr);
                                this.m_RUESTANF.Put("VERSCHI_NR", this.m_WV_POS.GetStr("VERSCHI_NR"));
                                this.m_RUESTANF.PutZero("GROESSE", iGroesse);
                                DateTime now = DateTime.Now;
                                this.m_RUESTANF.PutDatum("ERF_DAT", now);
                                // Time is stored as hours and minutes without separator, so 9:05
                                // becomes "0905".
                                this.m_RUESTANF.Put("ERF_ZEIT", string.Format("{0:D02}{1:D02}", now.Hour, now.Minute));
                                this.m_RUESTANF.unlock();
                                if (this.m_bOhneEtikett)
                                {
                                    iErgebnis = 0;
                                    break;
                                }
                                // Prints with bSeekWV_KOPF false, relying on WV_KOPF still being
                                // on the header found above.
                                iErgebnis = this.druckeEti() ? 0 : 3;
                                break;
                            }
                        }
                    }
                }
                this.m_WV_POS.HISSkip();
            }
            return iErgebnis;
        }

        /// <summary>
        /// Counts consecutive RUESTANF rows carrying this ID from where seekIt left the table; an
        /// ID of 0 or less or a failed seek returns 0.
        /// </summary>
        public int getAnzahlAufnahmen()
        {
            int iAnzahl = 0;
            if ((this.m_iId > 0) && (this.seekIt(true) == DBCode.__r4success))
            {
                this.m_bIstPersistent = true;
                while (!this.m_RUESTANF.eof() && (this.m_iId == this.m_RUESTANF.GetInt("ID")))
                {
                    iAnzahl++;
                    this.m_RUESTANF.HISSkip();
                }
            }
            return iAnzahl;
        }

        /// <summary>
        /// Reprints only the last row of the run, found by the same seek-next-ID-and-step-back as
        /// in addAufnahme; false if the run has no rows, the header is missing or printing fails.
        /// </summary>
        public bool nachdruckenEti()
        {
            if (this.m_RUESTANF == null)
            {
                this.m_RUESTANF = new DBDatei();
            }
            if (!this.m_RUESTANF.isValid())
            {
                this.m_RUESTANF.OpenDatei("RUESTANF");
            }
            this.m_RUESTANF.select("RUESTANF");
            string strFormatId = string.Format("{{0:D0{0}}}", this.m_RUESTANF.GetFeldLen("ID"));
            int id = this.getId();
            this.m_RUESTANF.HISSeek(string.Format(strFormatId, id + 1));
            return (this.m_RUESTANF.HISSkip(-1) == DBDatei.SUCCESS) && (id == this.m_RUESTANF.GetInt("ID")) && this.druckeEti(true);
        }

        private bool druckeEti()
        {
            return this.druckeEti(false);
        }

        /// <summary>
        /// With bSeekWV_KOPF false, the caller must already have WV_KOPF on the header for the
        /// current RUESTANF row, because its ANFIL is used as the label destination.
        /// </summary>
        private bool druckeEti(bool bSeekWV_KOPF)
        {
            if (bSeekWV_KOPF)
            {
                if (this.m_WV_KOPF == null)
                {
                    this.m_WV_KOPF = new DBDatei();
                }
                if (!this.m_WV_KOPF.isValid())
                {
                    this.m_WV_KOPF.OpenDatei("WV_KOPF");
                }
                this.m_WV_KOPF.select("WV_KOPF");
                if (this.m_WV_KOPF.HISSeek(this.m_RUESTANF.GetStr("IARTNR") + this.m_RUESTANF.GetStr("VERSCHI_NR")) != DBDatei.SUCCESS)
                {
                    return false;
                }
            }
            using (AI_Etiketten etiketten = new AI_Etiketten())
            {
                ArrayList alMengen = new ArrayList();
                int maxGroesse = AI_Einstellungen.MaxGroesse;
                int iGroessenIndex = 0;
                while (iGroessenIndex < maxGroesse)
                {
                    if (iGroessenIndex == (this.m_RUESTANF.GetInt("GROESSE") - 1))
                    {
                        alMengen.Add(1);
                    }
                    else
                    {
                        alMengen.Add(0);
                    }
                    iGroessenIndex++;
                }
                // Success means the label call reported more than zero labels.
                return (etiketten.ErzeugeTempEtiketten(this.m_RUESTANF.GetStr("IARTNR"), this.m_WV_KOPF.GetStr("ANFIL"), alMengen, 0x4e, true, true) > 0);
            }
        }

        public int druckeLieferscheine(string strLager, string strLayout, string strDrucker, string strFormat)
        {
            return this.druckeLieferscheine(strLager, strLayout, strDrucker, strFormat, true);
        }

        /// <summary>
        /// Throws if the run has no rows or if printing fails. Returns the number of delivery
        /// notes, or the negated value of werSperrtLiefDru when the store's delivery print lock is
        /// held.
        /// </summary>
        public int druckeLieferscheine(string strLager, string strLayout, string strDrucker, string strFormat, bool bSofort)
        {
            if (this.seekIt(true) != DBCode.__r4success)
            {
                throw new ApplicationException(DBCode.DBGetText(0x1a, 1, 0x19));
            }
            // Sums the run's rows per article plus transfer number; rows for key K with sizes 2, 2
            // and 5 give 0,2,0,0,1,... for K.
            SortedList listMengen = new SortedList();
            while (!this.m_RUESTANF.eof() && (this.m_iId == this.m_RUESTANF.GetInt("ID")))
            {
                string iArtNr = this.m_RUESTANF.GetStr("IARTNR");
                string strVerschiNr = this.m_RUESTANF.GetStr("VERSCHI_NR");
                string strSchluessel = iArtNr + strVerschiNr;
                if (listMengen.ContainsKey(strSchluessel))
                {
                    ArrayList alVorhanden = (ArrayList)listMengen[strSchluessel];
                    // GROESSE is used as a 1-based index into the vector, so a size outside
                    // 1..MaxGroesse throws.
                    int iMenge = (int)alVorhanden[this.m_RUESTANF.GetInt("GROESSE") - 1];
                    alVorhanden[this.m_RUESTANF.GetInt("GROESSE") - 1] = ++iMenge;
                }
                else
                {
                    ArrayList alMenge = new ArrayList();
                    int maxGroesse = AI_Einstellungen.MaxGroesse;
                    int iGroessenIndex = this.m_RUESTANF.GetInt("GROESSE") - 1;
                    for (int i = 0; i < maxGroesse; i++)
                    {
                        alMenge.Add((iGroessenIndex == i) ? 1 : 0);
                    }
                    listMengen.Add(strSchluessel, alMenge);
                }
                this.m_RUESTANF.HISSkip();
            }
            if (this.m_WV_KOPF == null)
            {
                this.m_WV_KOPF = new DBDatei();
            }
            if (!this.m_WV_KOPF.isValid())
            {
                this.m_WV_KOPF.OpenDatei("WV_KOPF");
            }
            this.m_WV_KOPF.select("WV_KOPF");
            if (this.m_WV_POS == null)
            {
                this.m_WV_POS = new DBDatei();
            }
            if (!this.m_WV_POS.isValid())
            {
                this.m_WV_POS.OpenDatei("WV_POS");
            }
            this.m_WV_POS.select("WV_POS");
            SortedList listLieferscheine = new SortedList();
            for (int j = 0; j < listMengen.Count; j++)
            {
                string strSchluessel = (string)listMengen.GetKey(j);
                // Keys without a matching request header are dropped, so delivery notes are
                // printed only for keys copied into listLieferscheine.
                if (this.m_WV_KOPF.HISSeek(strSchluessel) == DBDatei.SUCCESS)
                {
                    listLieferscheine.Add(listMengen.GetKey(j), listMengen[listMengen.GetKey(j)]);
                    // A header counts as done only if every WV_POS row for the key has a
                    // completion date; the first open row makes it partially done.
                    bool bErledigt = true;
                    this.m_WV_POS.HISSeek(strSchluessel);
                    while (!this.m_WV_POS.eof())
                    {
                        if (strSchluessel != this.m_WV_POS.GetStr("IARTNR") + this.m_WV_POS.GetStr("VERSCHI_NR"))
                        {
                            break;
                        }
                        if (this.m_WV_POS.GetDatum2("ERLEDIGT").Trim().Length < 8)
                        {
                            bErledigt = false;
                            break;
                        }
                        this.m_WV_POS.HISSkip();
                    }
                    // If the header cannot be locked its status is left unchanged, but its
                    // delivery note is still printed.
                    if (this.m_WV_KOPF.HISLock())
                    {
                        this.m_WV_KOPF.Put("STATUS", bErledigt ? AI_Umlager.StatErldigt : AI_Umlager.StatTeilErl);
                        this.m_WV_KOPF.unlock();
                    }
                }
            }
            AI_Umlager umlager = null;
            try
            {
                // Only with delivery number type 2 is printing serialized per store through
                // AI_Umlager's print lock.
                if (AI_Einstellungen.LiefNummerTyp == 2)
                {
                    umlager = new AI_Umlager();
                    if (!umlager.sperreLiefDru(strLager))
                    {
                        return (umlager.werSperrtLiefDru(strLager) * -1);
                    }
                }
                if (!AI_Umlager.druckeLieferscheine(strLayout, strDrucker, strFormat, listLieferscheine, "Ruest", bSofort ? 1 : 0))
                {
                    throw new ApplicationException(DBCode.DBGetText(0x1a, 1, 0x1a));
                }
            }
            finally
            {
                // The finally block runs after the early return on a held lock as well as after a
                // successful print or an exception.
                if (umlager != null)
                {
                    umlager.entsperreLiefDru();
                    umlager.Dispose();
                }
            }
            return listLieferscheine.Count;
        }

        /// <summary>
        /// Always returns true, including when the run has no rows.
        /// </summary>
        public bool loescheAufnahmen()
        {
            if (this.seekIt(true) == DBCode.__r4success)
            {
                while (!this.m_RUESTANF.eof() && (this.m_iId == this.m_RUESTANF.GetInt("ID")))
                {
                    int iRecNr = 0;
                    // The next row's record number is taken before deleting, so the walk can
                    // continue from it; 0 marks that the deleted row was the last in the file.
                    int iAktRecNr = this.m_RUESTANF.recNo();
                    this.m_RUESTANF.HISSkip();
                    if (!this.m_RUESTANF.eof())
                    {
                        iRecNr = this.m_RUESTANF.recNo();
                    }
                    this.m_RUESTANF.go(iAktRecNr);
                    this.m_RUESTANF.HISLock();
                    this.m_RUESTANF.LoeschSatz();
                    this.m_RUESTANF.unlock();
                    if (iRecNr == 0)
                    {
                        break;
                    }
                    // The loop condition then checks whether the row moved to still belongs to
                    // this run.
                    this.m_RUESTANF.go(iRecNr);
                }
            }
            return true;
        }

        /// <summary>
        /// Returns -1 for an ID of 0 or less or a table that is still not open, otherwise a DB
        /// code. Without bForceIt an already open table is not reselected or reseeked and success
        /// is returned as is.
        /// </summary>
        protected int seekIt(bool bForceIt)
        {
            bool bGeoeffnet = false;
            int dBCode = DBCode.__r4success;
            if (this.m_iId <= 0)
            {
                return -1;
            }
            if (this.m_RUESTANF == null)
            {
                this.m_RUESTANF = new DBDatei();
            }
            if (!this.m_RUESTANF.isValid())
            {
                dBCode = this.m_RUESTANF.OpenDatei("RUESTANF");
                if (dBCode == DBCode.__r4success)
                {
                    bGeoeffnet = true;
                }
                else
                {
                    return dBCode;
                }
            }
            if (!this.m_RUESTANF.isValid())
            {
                return -1;
            }
            if (bGeoeffnet || bForceIt)
            {
                dBCode = this.m_RUESTANF.select("RUESTANF");
                if (dBCode != DBCode.__r4success)
                {
                    return dBCode;
                }
                // The ID is zero-padded to the field width; width 4 turns ID 7 into "0007".
                string strFormatId = string.Format("{{0:D0{0}}}", this.m_RUESTANF.GetFeldLen("ID"));
                dBCode = this.m_RUESTANF.HISSeek(string.Format(strFormatId, this.m_iId));
            }
            return dBCode;
        }

        /// <summary>
        /// The workstation setting wins; the application-wide value is used only when it is blank.
        /// An empty result still turns the store filter on, so the first pass then skips only
        /// requests whose ANFIL equals the empty string.
        /// </summary>
        private string getStandortLager()
        {
            string strStandortLager = this.getStandortLager(false).Trim();
            if (strStandortLager.Length == 0)
            {
                strStandortLager = this.getStandortLager(true);
            }
            return strStandortLager;
        }

        /// <summary>
        /// Both reads use section Ruesten, key Lager, defaulting to an empty string; the global
        /// value is not trimmed.
        /// </summary>
        private string getStandortLager(bool bGlobal)
        {
            if (bGlobal)
            {
                return MiroRoNET.GetIniApp("Ruesten", "Lager", "");
            }
            return MiroRoNET.GetIniArbApp("Ruesten", "Lager", "");
        }

        // Nested Types
        public struct structAufnahme
        {
            public string m_strIArtNr;
            public string m_strVerschieNr;
            public string m_strGr;
            public int m_iMenge;
        }
    }
}
