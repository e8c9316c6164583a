/*
 * Holds one row of the WVIMPKAS table in memory, loads, creates and deletes it by ID, and books it
 * against transfer data through an AI_Umlager, writing each result back into that row. The row's
 * columns are cached in members, and the getters either return the cached value or read it again
 * through seekIt, which opens the table on demand. insert gets a new ID from a locked AI_Zaehler
 * and getNextID. erzeugeFehlerDS uses the same route to add a follow-up row for an amount that
 * could not be booked. buchen locks the loaded row, runs shared checks, then matches per-size
 * amounts against existing transfers when getSalamander() is true, or else takes one of four paths
 * chosen by the ART value. The static settings object is shared by all instances and is filled by
 * loadSettings, or created with an empty INI path by the first constructor.
 */
using System;
using System.Collections.Generic;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.BackOffice
{
    //-----------------------------------------------------------------
    // Klassendefinition
    //-----------------------------------------------------------------
    public class AI_KasseWV : AI_Modell
    {
        /// <summary>
        /// Key of the row this object stands for. initMembers sets it to null, seekIt refuses only
        /// string.Empty with -1, and loesche(string) and insert leave string.Empty behind once they
        /// are done.
        /// </summary>
        protected string m_strID;

        /// <summary>
        /// Cached string columns of the row. A null value means the column has not been read yet,
        /// which is what makes the matching getter go to the table.
        /// </summary>
        protected string m_strKasse;
        protected string m_strVerschiebeNummer;
        /// <summary>
        /// The ...Org members keep the value the row was created with. buchen may later replace
        /// m_strVerschiebeNummer and VERSCHI_NR with the number of the transfer it actually
        /// created, while VERSNR_ORG stays unchanged and is still used to find related rows.
        /// </summary>
        protected string m_strVerschiebeNummerOrg;
        protected string m_strNummer;
        protected string m_strLaufNummer;
        protected string m_strIArtNr;
        protected string m_strArtikelNr;

        protected string m_strFiliale;
        protected string m_strVonFiliale;
        protected string m_strAnFiliale;

        /// <summary>
        /// Size index of the row. buchen uses it minus one as an index into per-size arrays of
        /// length AI_Einstellungen.MaxGroesse, so it has to lie between 1 and that length. The
        /// article's getGrVon..getGrBis range is checked before the index is used.
        /// </summary>
        protected int m_iGroesseInGG;
        protected string m_strGroessentext;
        /// <summary>
        /// m_iMenge is the amount to book and m_iMengeOrg the amount the row was created with.
        /// erzeugeFehlerDS writes a reduced MENGE into the follow-up row but copies MENGE_ORG as it
        /// is, so the original amount is carried into every follow-up row.
        /// </summary>
        protected int m_iMenge;
        protected int m_iMengeOrg;
        /// <summary>
        /// MENGE_SOLL and its original. erzeugeFehlerDS lowers MENGE_SOLL by the booked part, and
        /// copies both MENGE_SOLL and MESOLL_ORG only for BA and BE rows.
        /// </summary>
        protected int m_iMengeSoll;
        protected int m_iMengeSollOrg;
        /// <summary>
        /// Amount actually booked. buchen raises it by each part it takes from a branch, so after a
        /// partial booking it stays below m_iMenge and the remainder moves into a new row.
        /// </summary>
        protected int m_iMengeGebucht;

        protected string m_strDatum;
        protected string m_strZeit;
        protected string m_strArt;
        protected string m_strTransaktionsID;
        protected string m_strPersonalNr;

        /// <summary>
        /// Alternative branch 1 that supplied part of this row, together with the amount taken from
        /// it and the number of the transfer created for that part. buchen fills these only when
        /// stock from that branch was used. insert starts them as empty strings and 0.
        /// </summary>
        protected string m_strAlternativFiliale1;
        protected int m_iAlternativFiliale1Menge;
        protected string m_strAlternativFiliale1VerschiebeNr;

        protected string m_strAlternativFiliale2;
        protected int m_iAlternativFiliale2Menge;
        protected string m_strAlternativFiliale2VerschiebeNr;

        /// <summary>
        /// Number of booking attempts. buchen compares it with WV_FehlerBuchen before doing
        /// anything else, and raises it on most outcomes when bBuchungsanzahlHochsetzen is true.
        /// </summary>
        protected int m_iAnzahlBuchungen;
        /// <summary>
        /// Once true, buchen returns OK at once and changes nothing.
        /// </summary>
        protected bool m_bIstGebucht;
        /// <summary>
        /// load and getFehlerNr store the negated FEHLER column here, and every write of FEHLER
        /// stores Math.Abs of the value, so the sign exists only in memory. Example: FEHLER 7 in
        /// the table is read as -7.
        /// </summary>
        protected int m_iFehler;


        /// <summary>
        /// Table handles opened on demand and kept for reuse. seekIt or insert opens m_WVIMPKAS,
        /// which then stays on the current row. The non-getSalamander path of buchen opens
        /// m_WV_KOPF and m_WV_POS, and erzeugeEintragWVTRANS opens m_WV_TRANS. closeDateien closes
        /// them and Dispose releases them.
        /// </summary>
        protected TaldeVik.DBDatei m_WVIMPKAS;
        protected TaldeVik.DBDatei m_WV_KOPF;
        protected TaldeVik.DBDatei m_WV_POS;
        protected TaldeVik.DBDatei m_WV_TRANS;

        /// <summary>
        /// Settings read by buchen: the getSalamander switch, article length, negative-stock
        /// switch, getBestaetAnf, and the closing month and year for MonatsabschlussFehler.
        /// </summary>
        protected MiroRo.Misc.AI_Einstellungen m_Einstellungen;
        /// <summary>
        /// Misc.getArtikelGroesse fills m_Artikel for this row, and it then supplies the size
        /// range, stock and size labels. m_ArtikelTest takes the lookups for sibling rows in the
        /// getSalamander path, so m_Artikel keeps this row's article during that loop.
        /// </summary>
        protected MiroRo.Artikel.AI_Artikel m_Artikel;
        protected MiroRo.Artikel.AI_Artikel m_ArtikelTest;

        /// <summary>
        /// Static, so every instance reads the same limits and modes. The first constructor creates
        /// it with an empty INI path if loadSettings has not run yet, and loadSettings either
        /// creates it from the given file or rereads into the existing object.
        /// </summary>
        protected static AI_BackOfficeSettings m_BackofficeToolSettings = null;

        /// <summary>
        /// Values of the ART column. AU and EI create or fill transfers from till rows, while BA
        /// and BE work on an existing transfer header. The public ART_ properties return these same
        /// strings, and erzeugeFehlerDS compares against the BA and BE ones.
        /// </summary>
        protected const string s_strART_Ausgang = "AU";
        protected const string s_strART_Eingang = "EI";
        protected const string s_strART_BestaetigungAusgang = "BA";
        protected const string s_strART_BestaetigungEingang = "BE";

        //---------------------------------------------------------
        // Konstruktoren
        //---------------------------------------------------------
        public AI_KasseWV() {
            // reset runs first and needs no helper objects. The settings and article helpers are
            // created afterwards and are released only by Dispose(true).
            reset();
            m_Einstellungen = new MiroRo.Misc.AI_Einstellungen();
            m_Artikel = new MiroRo.Artikel.AI_Artikel();
            m_ArtikelTest = new MiroRo.Artikel.AI_Artikel();
            // Only the first instance creates the shared settings. Later instances, and any object
            // already built by loadSettings, are left as they are.
            if (m_BackofficeToolSettings == null)
            {
                m_BackofficeToolSettings = new AI_BackOfficeSettings("");
            }
        }
        /// <summary>
        /// Runs the default constructor, then load. If no row has this ID, the object stays
        /// non-persistent, but m_strID keeps the given value, because load assigns it before
        /// seeking.
        /// </summary>
        public AI_KasseWV(string strID) : this()
        {
            if (load(strID)) m_bIstPersistent = true;
        }
        /// <summary>
        /// Fills the members without touching the table, so nothing is written and the object is
        /// not persistent. The current and Org members start with the same number and amounts.
        /// insert is the path that stores a new row.
        /// </summary>
        public AI_KasseWV(string strKasse, string strVerschiebeNummer, string strNummer, string strLaufNummer, string strIArtNr, string strArtikelNr, string strFiliale, string strVonFiliale,
            string strAnFiliale, int iGroesseInGG, string strGroessentext, int iMenge, int iMengeSoll, string strDatum, string strZeit, string strArt, string strTransaktionsID, string strPersonalNr) : this()
        {
            m_strKasse = strKasse;
            m_strVerschiebeNummer = strVerschiebeNummer;
            m_strVerschiebeNummerOrg = strVerschiebeNummer;
            m_strNummer = strNummer;
            m_strLaufNummer = strLaufNummer;
            m_strIArtNr = strIArtNr;
            m_strArtikelNr = strArtikelNr;

            m_strFiliale = strFiliale;
            m_strVonFiliale = strVonFiliale;
            m_strAnFiliale = strAnFiliale;

            m_iGroesseInGG = iGroesseInGG;
            m_strGroessentext = strGroessentext;
            m_iMenge = iMenge;
            m_iMengeOrg = iMenge;
            m_iMengeSoll = iMengeSoll;
            m_iMengeSollOrg = iMengeSoll;

            m_strDatum = strDatum;
            m_strZeit = strZeit;
            m_strArt = strArt;
            m_strTransaktionsID = strTransaktionsID;
            m_strPersonalNr = strPersonalNr;
        }
        //---------------------------------------------------------
        // Methoden
        //---------------------------------------------------------

        //---------------------------------------------------------
        // reset
        //---------------------------------------------------------
        public void reset() {
            // init is a base-class member. initMembers clears every cached column and the
            // persistent flag. closeDateien then closes open tables but keeps their handle objects
            // for reuse.
            init();
            initMembers();
            closeDateien();
        }
        //---------------------------------------------------------
        // initMembers
        //---------------------------------------------------------
        private void initMembers()
        {
            // null marks a string column as not read and 0 marks an integer column as not read.
            // The getters test exactly these values to decide whether to read the table again.
            m_strID = null;
            m_strKasse = null;
            m_strVerschiebeNummer = null;
            m_strVerschiebeNummerOrg = null;
            m_strNummer = null;
            m_strLaufNummer = null;
            m_strIArtNr = null;
            m_strArtikelNr = null;

            m_strFiliale = null;
            m_strVonFiliale = null;
            m_strAnFiliale = null;

            m_iGroesseInGG = 0;
            m_strGroessentext = null;
            m_iMenge = 0;
            m_iMengeOrg = 0;
            m_iMengeSoll = 0;
            m_iMengeSollOrg = 0;
            m_iMengeGebucht = 0;

            m_strDatum = null;
            m_strZeit = null;
            m_strArt = null;
            m_strTransaktionsID = null;
            m_strPersonalNr = null;

            m_strAlternativFiliale1 = null;
            m_iAlternativFiliale1Menge = 0;
            m_strAlternativFiliale1VerschiebeNr = null;

            m_strAlternativFiliale2 = null;
            m_iAlternativFiliale2Menge = 0;
            m_strAlternativFiliale2VerschiebeNr = null;

            m_iAnzahlBuchungen = 0;
            m_bIstGebucht = false;
            m_iFehler = 0;

            m_bIstPersistent = false;

        }
        //---------------------------------------------------------
        // Destruktor
        //---------------------------------------------------------
        ~AI_KasseWV()
        {
            // The finalizer passes false, so Dispose only sets the disposed flag and does not
            // close tables or dispose helper objects from the finalizer thread.
            Dispose(false);
        }

        //---------------------------------------------------------
        // Dispose
        //---------------------------------------------------------
        protected override void Dispose(Boolean disposing)
        {
            // The disposed flag makes repeated calls harmless.
            if (!this.m_bDisposed)
            {
                if (disposing)
                {
                    // Closes the tables before their handles are disposed, then releases the three
                    // helper objects created by the constructor.
                    closeDateien();
                    if (m_WVIMPKAS != null) m_WVIMPKAS.Dispose();
                    if (m_WV_KOPF != null) m_WV_KOPF.Dispose();
                    if (m_WV_POS != null) m_WV_POS.Dispose();
                    if (m_WV_TRANS != null) m_WV_TRANS.Dispose();
                    if (m_Einstellungen != null) m_Einstellungen.Dispose();
                    if (m_Artikel != null) m_Artikel.Dispose();
                    if (m_ArtikelTest != null) m_ArtikelTest.Dispose();
                }
                m_bDisposed = true;
            }
        }  
        /// <summary>
        /// Acts only on handles that exist and report isValid, so it runs without error on a fresh
        /// object or twice in a row. The handle objects stay allocated and are reopened later by
        /// seekIt or buchen.
        /// </summary>
        public override void closeDateien()
        {
            if (m_WVIMPKAS != null && m_WVIMPKAS.isValid()) m_WVIMPKAS.close();
            if (m_WV_KOPF != null && m_WV_KOPF.isValid()) m_WV_KOPF.close();
            if (m_WV_POS != null && m_WV_POS.isValid()) m_WV_POS.close();
            if (m_WV_TRANS != null && m_WV_TRANS.isValid()) m_WV_TRANS.close();
        }
        //---------------------------------------------------------
        // loadSettings
        //---------------------------------------------------------
        public static bool loadSettings(string IniDatei, bool bForceReloadSetting = false)
        {
            // The first call creates the shared object for this path and reads it. Later calls
            // reread through leseINI with the path and the force flag, and AI_BackOfficeSettings
            // decides what that does. The result is whatever leseINI reports.
            if (m_BackofficeToolSettings == null)
            {
                m_BackofficeToolSettings = new AI_BackOfficeSettings(IniDatei);
                return m_BackofficeToolSettings.leseINI();
            }

            return m_BackofficeToolSettings.leseINI(IniDatei, bForceReloadSetting);
        }
        //---------------------------------------------------------
        // SeekIt 
        //---------------------------------------------------------
        protected int seekIt(bool bForceIt) {
            // bCloseIt records that this call had to open the table. A freshly opened table then
            // gets a seek even when bForceIt is false, since it has no current row for the ID yet.
            bool bCloseIt = false;
            int iRC = TaldeVik.DBCode.__r4success;

            // Only string.Empty stops here with -1. A null ID goes on to the seek.
            if (m_strID == string.Empty) return -1;

            // Opens WVIMPKAS on first use. If the open fails, the library code is returned
            // unchanged, so callers see something other than __r4success.
            if (m_WVIMPKAS == null) m_WVIMPKAS = new TaldeVik.DBDatei();
            if (m_WVIMPKAS.isValid() == false) {
                iRC = m_WVIMPKAS.OpenDatei("WVIMPKAS");
                if (TaldeVik.DBCode.__r4success == iRC)
                    bCloseIt = true;
                else
                    return iRC;
            }
            if (m_WVIMPKAS.isValid() == false) return -1;

            // When the table was already open and bForceIt is false, no seek happens and success
            // is returned, so callers read whatever row is current. The getters depend on this
            // when called with bRefresh false.
            if (bCloseIt | bForceIt) {
                iRC = m_WVIMPKAS.select("WVIMPKID");
                if (iRC != TaldeVik.DBCode.__r4success) return iRC;

                // Selects the WVIMPKID index before seeking, because the ID is searched on that
                // index. The seek result becomes the return value.
                iRC = m_WVIMPKAS.HISHartSeek(m_strID);
            }
            return iRC;
        }

        //---------------------------------------------------------
        // Load
        //---------------------------------------------------------
        public bool load(string strID)
        {
            // Clears the previous row's members first. After initMembers, m_strID is null, and
            // null differs from string.Empty, so this also clears on a fresh object.
            if (istPersistent() || m_strID != string.Empty) initMembers();

            m_strID = strID;
            // Forces a seek so the row for the new ID becomes current. On any other result nothing
            // is read, and the method returns false with m_strID still set.
            if (seekIt(true) == TaldeVik.DBCode.__r4success) {
                m_bIstPersistent = true;
                // Each column uses the same reader here as in its getter, GetStr for KASSE,
                // LAUFNR, branches, DATUM and ZEIT and GetTrim for the others, so a cached value
                // and a refreshed value compare equal.
                m_strKasse = m_WVIMPKAS.GetStr("KASSE");
                m_strVerschiebeNummer = m_WVIMPKAS.GetTrim("VERSCHI_NR");
                m_strVerschiebeNummerOrg = m_WVIMPKAS.GetTrim("VERSNR_ORG");
                m_strNummer = m_WVIMPKAS.GetTrim("NUMMER");
                m_strLaufNummer = m_WVIMPKAS.GetStr("LAUFNR");
                m_strIArtNr = m_WVIMPKAS.GetTrim("IARTNR");
                m_strArtikelNr = m_WVIMPKAS.GetTrim("ARTIKELNR");

                m_strFiliale = m_WVIMPKAS.GetStr("FILIALE");
                m_strVonFiliale = m_WVIMPKAS.GetStr("VONFILIALE");
                m_strAnFiliale = m_WVIMPKAS.GetStr("ANFILIALE");

                m_iGroesseInGG = m_WVIMPKAS.GetInt("GROESSE");
                m_strGroessentext = m_WVIMPKAS.GetTrim("GROESSETXT");
                m_iMenge = m_WVIMPKAS.GetInt("MENGE");
                m_iMengeOrg = m_WVIMPKAS.GetInt("MENGE_ORG");
                m_iMengeSoll = m_WVIMPKAS.GetInt("MENGE_SOLL");
                m_iMengeSollOrg = m_WVIMPKAS.GetInt("MESOLL_ORG");
                m_iMengeGebucht = m_WVIMPKAS.GetInt("MENGE_GEBU");

                m_strDatum = m_WVIMPKAS.GetStr("DATUM");
                m_strZeit = m_WVIMPKAS.GetStr("ZEIT");
                m_strArt = m_WVIMPKAS.GetTrim("ART");
                m_strTransaktionsID = m_WVIMPKAS.GetTrim("TRANS_ID");
                m_strPersonalNr = m_WVIMPKAS.GetTrim("PERSNR");

                m_strAlternativFiliale1 = m_WVIMPKAS.GetTrim("ALT_FIL1");
                m_iAlternativFiliale1Menge = m_WVIMPKAS.GetInt("AF1_MENGE");
                m_strAlternativFiliale1VerschiebeNr = m_WVIMPKAS.GetTrim("AF1_VERSNR");

                m_strAlternativFiliale2 = m_WVIMPKAS.GetTrim("ALT_FIL2");
                m_iAlternativFiliale2Menge = m_WVIMPKAS.GetInt("AF2_MENGE");
                m_strAlternativFiliale2VerschiebeNr = m_WVIMPKAS.GetTrim("AF2_VERSNR");

                m_iAnzahlBuchungen = m_WVIMPKAS.GetInt("ANZ_BUCH");
                m_bIstGebucht = m_WVIMPKAS.GetBool("GEBUCHT");
                // FEHLER is stored positive. Negating it here gives the in-memory sign that
                // getFehlerNr and getFehlerCode work with.
                m_iFehler = -1 * m_WVIMPKAS.GetInt("FEHLER");
            }
            return m_bIstPersistent;
        }
        /// <summary>
        /// Read-only access to the four ART values, so code outside the class can build or filter
        /// rows without copying the strings.
        /// </summary>
        public static string ART_Ausgang
        {
            get { return s_strART_Ausgang; }
        }
        public static string ART_Eingang
        {
            get { return s_strART_Eingang; }
        }
        public static string ART_BestaetigungAusgang
        {
            get { return s_strART_BestaetigungAusgang; }
        }
        public static string ART_BestaetigungEingang
        {
            get { return s_strART_BestaetigungEingang; }
        }
        //---------------------------------------------------------
        // getID bzw. getID(bool bRefresh)
        //---------------------------------------------------------
        public string getID()
        {
            return getID(false);
        }
        public string getID(bool bRefresh)
        {
            // This is the pattern all string getters share. A copy of the cached value is returned
            // unless bRefresh is set or nothing is cached. Without a persistent row, or when the
            // seek fails, an empty string comes back. Otherwise the column is read, cached and
            // returned as a copy.
            if (!bRefresh && (m_strID != null)) return string.Copy(m_strID);

            // Persistent is a base-class member. When it is false, no table access happens.
            if (!Persistent) return new string(' ', 0);

            // With bRefresh false and the table already open, seekIt does not move, so the value
            // comes from the current row. That is the loaded row unless another call on this
            // handle moved it.
            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
                return new string(' ', 0);

            m_strID = m_WVIMPKAS.GetStr("ID");
            return string.Copy(m_strID);
        }
        public string getKasse()
        {
            return getKasse(false);
        }
        public string getKasse(bool bRefresh)
        {
            // KASSE is read untrimmed, as in load. buchen joins rows by comparing it with
            // untrimmed values of other rows.
            if ((!bRefresh) && (m_strKasse != null)) return string.Copy(m_strKasse);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strKasse = m_WVIMPKAS.GetStr("KASSE");
            return string.Copy(m_strKasse);
        }
        //---------------------------------------------------------
        // getVerschiebeNummer bzw. getVerschiebeNummer(bool bRefresh)
        //---------------------------------------------------------
        public string getVerschiebeNummer()
        {
            return getVerschiebeNummer(false);
        }
        public string getVerschiebeNummer(bool bRefresh)
        {
            // The cached value may be a number buchen wrote after a successful transfer, not the
            // one given at insert.
            if (!bRefresh && (m_strVerschiebeNummer != null)) return string.Copy(m_strVerschiebeNummer);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
                return new string(' ', 0);

            m_strVerschiebeNummer = m_WVIMPKAS.GetTrim("VERSCHI_NR");
            return string.Copy(m_strVerschiebeNummer);
        }
        public string getVerschiebeNummerOrg()
        {
            return getVerschiebeNummerOrg(false);
        }
        public string getVerschiebeNummerOrg(bool bRefresh)
        {
            // VERSNR_ORG keeps the number from insert even after buchen has replaced VERSCHI_NR.
            if (!bRefresh && (m_strVerschiebeNummerOrg != null)) return string.Copy(m_strVerschiebeNummerOrg);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
                return new string(' ', 0);

            m_strVerschiebeNummerOrg = m_WVIMPKAS.GetTrim("VERSNR_ORG");
            return string.Copy(m_strVerschiebeNummerOrg);
        }
        //---------------------------------------------------------
        // getNummer bzw. getNummer(bool bRefresh)
        //---------------------------------------------------------
        public string getNummer()
        {
            return getNummer(false);
        }
        public string getNummer(bool bRefresh)
        {
            // NUMMER is trimmed. buchen compares it with trimmed values when it gathers rows of
            // the same till document.
            if (!bRefresh && (m_strNummer != null)) return string.Copy(m_strNummer);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strNummer = m_WVIMPKAS.GetTrim("NUMMER");
            return string.Copy(m_strNummer);
        }
        //---------------------------------------------------------
        // getLaufNummer bzw. getLaufNummer(bool bRefresh)
        //---------------------------------------------------------
        public string getLaufNummer()
        {
            return getLaufNummer(false);
        }
        public string getLaufNummer(bool bRefresh)
        {
            // LAUFNR is read untrimmed with GetStr, matching load.
            if ((!bRefresh) && (m_strLaufNummer != null))
                return string.Copy(m_strLaufNummer);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
                return new string(' ', 0);

            m_strLaufNummer = m_WVIMPKAS.GetStr("LAUFNR");
            return string.Copy(m_strLaufNummer);
        }
        //---------------------------------------------------------
        // getIArtNr bzw. getIArtNr(bool bRefresh)
        //---------------------------------------------------------
        public string getIArtNr()
        {
            return getIArtNr(false);
        }
        public string getIArtNr(bool bRefresh)
        {
            // Trimmed IArtNr. buchen may correct it in the row when the article lookup returns a
            // different one.
            if (!bRefresh && (m_strIArtNr != null)) return string.Copy(m_strIArtNr);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strIArtNr = m_WVIMPKAS.GetTrim("IARTNR");
            return string.Copy(m_strIArtNr);
        }
        /// <summary>
        /// getArtikelNr
        /// </summary>
        /// <returns></returns>
        public string getArtikelNr()
        {
            return getArtikelNr(false);
        }
        public string getArtikelNr(bool bRefresh)
        {
            // Article number as stored, trimmed. buchen passes it to Misc.getArtikelGroesse with
            // the IArtNr, size and size text.
            if (!bRefresh && (m_strArtikelNr != null)) return string.Copy(m_strArtikelNr);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strArtikelNr = m_WVIMPKAS.GetTrim("ARTIKELNR");
            return string.Copy(m_strArtikelNr);
        }
        /// <summary>
        /// getFilialNr
        /// </summary>
        /// <returns></returns>
        public string getFilialNr()
        {
            return getFilialNr(false);
        }
        public string getFilialNr(bool bRefresh)
        {
            // FILIALE is untrimmed and forms the first part of the seek key in the getSalamander
            // path.
            if ((!bRefresh) && (m_strFiliale != null)) return string.Copy(m_strFiliale);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strFiliale = m_WVIMPKAS.GetStr("FILIALE");
            return string.Copy(m_strFiliale);
        }
        public string getVonFilialNr()
        {
            return getVonFilialNr(false);
        }
        public string getVonFilialNr(bool bRefresh)
        {
            // Sending branch, untrimmed. buchen converts it with Convert.ToInt32 when it creates
            // transfers.
            if ((!bRefresh) && (m_strVonFiliale != null)) return string.Copy(m_strVonFiliale);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strVonFiliale = m_WVIMPKAS.GetStr("VONFILIALE");
            return string.Copy(m_strVonFiliale);
        }
        public string getAnFilialNr()
        {
            return getAnFilialNr(false);
        }
        public string getAnFilialNr(bool bRefresh)
        {
            // Receiving branch. buchen requires it to differ from the sending branch.
            if ((!bRefresh) && (m_strAnFiliale != null)) return string.Copy(m_strAnFiliale);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strAnFiliale = m_WVIMPKAS.GetStr("ANFILIALE");
            return string.Copy(m_strAnFiliale);
        }
        public int getGroessenindex()
        {
            return getGroessenindex(false);
        }
        public int getGroessenindex(bool bRefresh)
        {
            // Integer getters treat 0 as not cached, so a stored GROESSE of 0 is read from the
            // table on every call. 0 is also what a non-persistent object or a failed seek
            // returns.
            if (!bRefresh && m_iGroesseInGG > 0) return m_iGroesseInGG;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;

            m_iGroesseInGG = m_WVIMPKAS.GetInt("GROESSE");
            return m_iGroesseInGG;
        }
        public string getGroessentext()
        {
            return getGroessentext(false);
        }
        public string getGroessentext(bool bRefresh)
        {
            // Trimmed size text. FehlerCodeToString shows it together with the size index for
            // GroesseFalsch.
            if (!bRefresh && m_strGroessentext != null)
                return string.Copy(m_strGroessentext);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
                return new string(' ', 0);

            m_strGroessentext = m_WVIMPKAS.GetTrim("GROESSETXT");
            return string.Copy(m_strGroessentext);
        }
        public int getMenge()
        {
            return getMenge(false);
        }
        public int getMenge(bool bRefresh)
        {
            // MENGE 0 is valid for BA and BE rows, and such a row is read again on every call,
            // because 0 counts as not cached.
            if (!bRefresh && m_iMenge > 0) return m_iMenge;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;
            
            m_iMenge = m_WVIMPKAS.GetInt("MENGE");
            return m_iMenge;
        }
        public int getMengeOrg()
        {
            return getMengeOrg(false);
        }
        public int getMengeOrg(bool bRefresh)
        {
            // Original amount. erzeugeFehlerDS copies it into follow-up rows unchanged.
            if (!bRefresh && m_iMengeOrg > 0) return m_iMengeOrg;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;
            
            m_iMengeOrg = m_WVIMPKAS.GetInt("MENGE_ORG");
            return m_iMengeOrg;
        }
        public int getMengeSoll()
        {
            return getMengeSoll(false);
        }
        public int getMengeSoll(bool bRefresh)
        {
            // Same 0 rule as getMenge. A row inserted with MENGE_SOLL 0 is reread each time.
            if (!bRefresh && m_iMengeSoll > 0) return m_iMengeSoll;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;

            m_iMengeSoll = m_WVIMPKAS.GetInt("MENGE_SOLL");
            return m_iMengeSoll;
        }
        public int getMengeSollOrg()
        {
            return getMengeSollOrg(false);
        }
        public int getMengeSollOrg(bool bRefresh)
        {
            // MESOLL_ORG is written once by insert and copied by erzeugeFehlerDS only for BA and
            // BE rows.
            if (!bRefresh && m_iMengeSollOrg > 0) return m_iMengeSollOrg;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;

            m_iMengeSollOrg = m_WVIMPKAS.GetInt("MESOLL_ORG");
            return m_iMengeSollOrg;
        }
        public int getMengeGebucht()
        {
            return getMengeGebucht(false);

        }
        public int getMengeGebucht(bool bRefresh)
        {
            // Stays 0 until buchen books something, so an unbooked row always goes to the table
            // here.
            if (!bRefresh && m_iMengeGebucht > 0) return m_iMengeGebucht;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;

            m_iMengeGebucht = m_WVIMPKAS.GetInt("MENGE_GEBU");
            return m_iMengeGebucht;
        }
        public string getDatum()
        {
            return getDatum(false);
        }
        public string getDatum(bool bRefresh)
        {
            // DATUM is text that buchen parses as yyyyMMdd.
            if ((!bRefresh) && (m_strDatum != null)) return string.Copy(m_strDatum);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strDatum = m_WVIMPKAS.GetStr("DATUM");
            return string.Copy(m_strDatum);
        }
        public string getZeit()
        {
            return getZeit(false);
        }
        public string getZeit(bool bRefresh)
        {
            // ZEIT is text that buchen parses as HHmmss in its non-getSalamander path.
            if ((!bRefresh) && (m_strZeit != null)) return string.Copy(m_strZeit);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strZeit = m_WVIMPKAS.GetStr("ZEIT");
            return string.Copy(m_strZeit);
        }
        public string getArt()
        {
            return getArt(false);
        }
        public string getArt(bool bRefresh)
        {
            // Trimmed ART value, compared with the AU, EI, BA and BE constants.
            if ((!bRefresh) && (m_strArt != null)) return string.Copy(m_strArt);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strArt = m_WVIMPKAS.GetTrim("ART");
            return string.Copy(m_strArt);
        }
        public string getTransaktionsID()
        {
            return getTransaktionsID(false);
        }
        public string getTransaktionsID(bool bRefresh)
        {
            // An empty TRANS_ID means buchen writes no WV_TRANS entry for this row.
            if ((!bRefresh) && (m_strTransaktionsID != null)) return string.Copy(m_strTransaktionsID);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strTransaktionsID = m_WVIMPKAS.GetTrim("TRANS_ID");
            return string.Copy(m_strTransaktionsID);
        }
        public string getPersonalNr()
        {
            return getPersonalNr(false);
        }
        public string getPersonalNr(bool bRefresh)
        {
            // Trimmed staff number, copied by erzeugeFehlerDS into follow-up rows.
            if ((!bRefresh) && (m_strPersonalNr != null)) return string.Copy(m_strPersonalNr);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strPersonalNr = m_WVIMPKAS.GetTrim("PERSNR");
            return string.Copy(m_strPersonalNr);
        }
        public string getAlternativFiliale1()
        {
            return getAlternativFiliale1(false);
        }
        public string getAlternativFiliale1(bool bRefresh)
        {
            // insert stores an empty string, so after insert this returns the cached empty value
            // without a table read.
            if (!bRefresh && m_strAlternativFiliale1 != null) return string.Copy(m_strAlternativFiliale1);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strAlternativFiliale1 = m_WVIMPKAS.GetTrim("ALT_FIL1");
            return string.Copy(m_strAlternativFiliale1);
        }
        /// <summary>
        /// getAlternativFiliale1Menge
        /// </summary>
        /// <returns></returns>
        public int getAlternativFiliale1Menge()
        {
            return getAlternativFiliale1Menge(false);
        }
        public int getAlternativFiliale1Menge(bool bRefresh)
        {
            // Amount taken from alternative branch 1 at the last booking, or 0 when none was.
            if (!bRefresh && m_iAlternativFiliale1Menge > 0) return m_iAlternativFiliale1Menge;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;

            m_iAlternativFiliale1Menge = m_WVIMPKAS.GetInt("AF1_MENGE");
            return m_iAlternativFiliale1Menge;
        }
        public string getAlternativFiliale1VerschiebeNr()
        {
            return getAlternativFiliale1VerschiebeNr(false);
        }
        public string getAlternativFiliale1VerschiebeNr(bool bRefresh)
        {
            // Number of the transfer created from alternative branch 1.
            if ((!bRefresh) && (m_strAlternativFiliale1VerschiebeNr != null))
                return string.Copy(m_strAlternativFiliale1VerschiebeNr);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
                return new string(' ', 0);

            m_strAlternativFiliale1VerschiebeNr = m_WVIMPKAS.GetTrim("AF1_VERSNR");
            return string.Copy(m_strAlternativFiliale1VerschiebeNr);
        }

        //---------------------------------------------------------
        // getAlternativFiliale2 bzw. getAlternativFiliale2(bool bRefresh)
        //---------------------------------------------------------
        public string getAlternativFiliale2()
        {
            return getAlternativFiliale2(false);
        }
        public string getAlternativFiliale2(bool bRefresh)
        {
            // Same rules as alternative branch 1, filled only when branch 1 did not cover the
            // whole amount.
            if (!bRefresh && m_strAlternativFiliale2 != null) return string.Copy(m_strAlternativFiliale2);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return new string(' ', 0);

            m_strAlternativFiliale2 = m_WVIMPKAS.GetTrim("ALT_FIL2");
            return string.Copy(m_strAlternativFiliale2);
        }
        /// <summary>
        /// getAlternativFiliale2Menge
        /// </summary>
        /// <returns></returns>
        public int getAlternativFiliale2Menge()
        {
            return getAlternativFiliale2Menge(false);
        }
        public int getAlternativFiliale2Menge(bool bRefresh)
        {
            // Amount taken from alternative branch 2, or 0.
            if (!bRefresh && m_iAlternativFiliale2Menge > 0) return m_iAlternativFiliale2Menge;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;

            m_iAlternativFiliale2Menge = m_WVIMPKAS.GetInt("AF2_MENGE");
            return m_iAlternativFiliale2Menge;
        }
        public string getAlternativFiliale2VerschiebeNr()
        {
            return getAlternativFiliale2VerschiebeNr(false);
        }
        public string getAlternativFiliale2VerschiebeNr(bool bRefresh)
        {
            // Number of the transfer created from alternative branch 2.
            if ((!bRefresh) && (m_strAlternativFiliale2VerschiebeNr != null))
                return string.Copy(m_strAlternativFiliale2VerschiebeNr);

            if (!Persistent) return new string(' ', 0);

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
                return new string(' ', 0);

            m_strAlternativFiliale2VerschiebeNr = m_WVIMPKAS.GetTrim("AF2_VERSNR");
            return string.Copy(m_strAlternativFiliale2VerschiebeNr);
        }
        public int getAnzahlBuchungen()
        {
            return getAnzahlBuchungen(false);
        }
        public int getAnzahlBuchungen(bool bRefresh)
        {
            // Attempts counted so far. With 0 it rereads, so a fresh row is read from the table
            // each call.
            if (!bRefresh && m_iAnzahlBuchungen > 0) return m_iAnzahlBuchungen;

            if (!Persistent) return 0;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return 0;

            m_iAnzahlBuchungen = m_WVIMPKAS.GetInt("ANZ_BUCH");
            return m_iAnzahlBuchungen;
        }
        public bool getGebucht()
        {
            return getGebucht(false);
        }
        public bool getGebucht(bool bRefresh)
        {
            // Unlike the other getters, false is a valid cached value. Without bRefresh the member
            // is returned as it is, even on an object that was never loaded.
            if (!bRefresh) return m_bIstGebucht;

            if (!Persistent) return false;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return false;

            m_bIstGebucht = m_WVIMPKAS.GetBool("GEBUCHT");
            return m_bIstGebucht;
        }
        public int getFehlerNr()
        {
            return getFehlerNr(false);
        }
        public int getFehlerNr(bool bRefresh)
        {
            // Only a negative cached value counts as known. 0 leads to a table read.
            if (!bRefresh && m_iFehler < 0) return m_iFehler;

            // -99 is returned when there is no persistent row or the seek fails.
            if (!Persistent) return -99;

            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success) return -99;

            // Same negation as in load.
            m_iFehler = -1 * m_WVIMPKAS.GetInt("FEHLER");
            return m_iFehler;
        }
        public Misc.BackOfficeFehlerCode getFehlerCode()
        {
            return getFehlerCode(false);
        }
        public Misc.BackOfficeFehlerCode getFehlerCode(bool bRefresh)
        {
            // The number from getFehlerNr is cast straight to BackOfficeFehlerCode, so -99 or any
            // number without a named member comes back as that raw enum value.
            int iFehler = getFehlerNr(bRefresh);
            try
            {
                return (Misc.BackOfficeFehlerCode)iFehler;
            }
            catch
            {
                return Misc.BackOfficeFehlerCode.UNDEFINIERT;
            }
        }
        //---------------------------------------------------------
        // loesche
        //---------------------------------------------------------
        public bool loesche()
        {
            // A persistent object deletes its row by the current ID. Otherwise there is nothing
            // stored, and reset just clears the members.
            if (m_bIstPersistent) return loesche(m_strID);

            reset();
            return true;
        }
        public bool loesche(string strID)
        {
            // Only string.Empty is refused. initMembers then drops the loaded row's members before
            // the seek, even if the deletion fails afterwards.
            if (strID == string.Empty) return false;

            initMembers();

            m_strID = strID;
            if (seekIt(true) == TaldeVik.DBCode.__r4success)
            {
                try
                {
                    // The row is deleted only when HISLock succeeds. A failed lock or any
                    // exception is passed over, and the method still returns true; only a failed
                    // seek yields false.
                    if (m_WVIMPKAS.HISLock())
                    {
                        m_WVIMPKAS.LoeschSatz();
                        m_WVIMPKAS.unlock();
                    }
                }
                catch
                {
                }
            }
            else {
                m_strID = string.Empty;
                return false;
            }

            // m_strID ends as string.Empty on both outcomes, so seekIt returns -1 until load or
            // insert sets a new ID.
            m_strID = string.Empty;
            return true;
        }
        //---------------------------------------------------------
        // insert 
        //---------------------------------------------------------
        public int insert(ref string strID, string strKasse, string strVerschiebeNummer, string strNummer, string strLaufNummer, string strIArtNr, string strArtikelNr, string strFiliale, string strVonFiliale,
            string strAnFiliale, int iGroesseInGG, string strGroessentext, int iMenge, int iMengeSoll, string strDatum, string strZeit, string strArt, string strTransaktionsID, string strPersonalNr)
        {
            string strNewID = string.Empty;

            // strID is the caller's output. It starts empty and receives the new ID only after the
            // row is written.
            strID = string.Empty;
            m_strID = string.Empty;

            // Return codes: -1 open failed, -2 table not valid, -3 index select failed, -4 append
            // failed, -5 no ID from getNextID, -6 counter not obtained, 0 success.
            if (m_WVIMPKAS == null)  m_WVIMPKAS = new TaldeVik.DBDatei("WVIMPKAS");
            if (m_WVIMPKAS.isValid() == false)
            {
                if (m_WVIMPKAS.OpenDatei("WVIMPKAS") != TaldeVik.DBCode.__r4success)
                    return -1;
            }
            if (m_WVIMPKAS.isValid() == false) return -2;
            if (m_WVIMPKAS.select("WVIMPKID") != TaldeVik.DBCode.__r4success) return -3;

            // Repeats only while the counter cannot be obtained. Each pass creates an AI_Zaehler
            // for BACKOFF_WV, and a pass that gets a valid one leaves the loop through a break in
            // every branch. On the tenth invalid counter the method stops with -6.
            int iAnzahlZaehlerversuche = 0;
            int iRC = 0;
            while (iAnzahlZaehlerversuche <= 10 && iRC == 0 && strID == string.Empty && strNewID == string.Empty)
            {
                iAnzahlZaehlerversuche++;

                using (MiroRo.Misc.AI_Zaehler zaehler = new MiroRo.Misc.AI_Zaehler(MiroRo.Misc.AI_Zaehler.ZAEHLER_ID.BACKOFF_WV, true))
                {
                    if (!zaehler.istGueltig())
                    {
                        if (iAnzahlZaehlerversuche == 10)
                        { iRC = -6; break; } //10 Versuche den Zähler zu sperren

                        continue;
                    }

                    // getNextID works out the ID and writes it into the counter while this call
                    // holds the counter.
                    int iNewID = getNextID(zaehler);
                    if (iNewID > 0)
                    {
                        // Pads the number with zeros to the width of the ID column. The inner
                        // Format builds a pattern such as {0:D06} for width 6, so 42 becomes
                        // 000042.
                        strNewID = string.Format(String.Format("{{0:D0{0}}}", m_WVIMPKAS.GetFeldLen("ID")), iNewID);

                        m_strID = strNewID;

                        // A new row is appended, and only its ID is written and flushed while the
                        // counter is still held. The counter is released before the other columns
                        // are filled.
                        if (m_WVIMPKAS.NeuAppend() != TaldeVik.DBCode.__r4success)
                        {
                            zaehler.UnLockZaehler();
                            iRC = -4; break;
                        }

                        m_WVIMPKAS.Put("ID", m_strID);
                        m_WVIMPKAS.flush();

                        zaehler.UnLockZaehler();

                        // The members take the arguments. Current and Org members get the same
                        // number and amounts, MENGE_GEBU starts at 0, and the alternative-branch
                        // strings start as empty strings rather than null, so their getters return
                        // them without a table read.
                        m_strKasse = strKasse;
                        m_strVerschiebeNummer = strVerschiebeNummer;
                        m_strVerschiebeNummerOrg = strVerschiebeNummer;
                        m_strNummer = strNummer;
                        m_strLaufNummer = strLaufNummer;
                        m_strIArtNr = strIArtNr;
                        m_strArtikelNr = strArtikelNr;

                        m_strFiliale = strFiliale;
                        m_strVonFiliale = strVonFiliale;
                        m_strAnFiliale = strAnFiliale;

                        m_iGroesseInGG = iGroesseInGG;
                        m_strGroessentext = strGroessentext;
                        m_iMenge = iMenge;
                        m_iMengeOrg = iMenge;
                        m_iMengeSoll = iMengeSoll;
                        m_iMengeSollOrg = iMengeSoll;
                        m_iMengeGebucht = 0;

                        m_strDatum = strDatum;
                        m_strZeit = strZeit;
                        m_strArt = strArt;
                        m_strTransaktionsID = strTransaktionsID;
                        m_strPersonalNr = strPersonalNr;

                        m_strAlternativFiliale1 = "";
                        m_iAlternativFiliale1Menge = 0;
                        m_strAlternativFiliale1VerschiebeNr = "";

                        m_strAlternativFiliale2 = "";
                        m_iAlternativFiliale2Menge = 0;
                        m_strAlternativFiliale2VerschiebeNr = "";

                        m_iAnzahlBuchungen = 0;
                        m_bIstGebucht = false;
                        m_iFehler = 0;

                        // Persistent from here on, so the getters may read from the table.
                        m_bIstPersistent = true;

                        m_WVIMPKAS.SetAutoAZ(false);
                        m_WVIMPKAS.Put("KASSE", m_strKasse);
                        m_WVIMPKAS.Put("VERSCHI_NR", m_strVerschiebeNummer);
                        m_WVIMPKAS.Put("VERSNR_ORG", m_strVerschiebeNummerOrg);
                        m_WVIMPKAS.Put("NUMMER", m_strNummer);
                        m_WVIMPKAS.Put("LAUFNR", m_strLaufNummer);
                        m_WVIMPKAS.Put("IARTNR", m_strIArtNr);
                        m_WVIMPKAS.Put("ARTIKELNR", m_strArtikelNr);

                        m_WVIMPKAS.Put("FILIALE", m_strFiliale);
                        m_WVIMPKAS.Put("VONFILIALE", m_strVonFiliale);
                        m_WVIMPKAS.Put("ANFILIALE", m_strAnFiliale);

                        // GROESSE is written with PutZero, the same call used for size columns in
                        // erzeugeFehlerDS and in the WV_POS writes.
                        m_WVIMPKAS.PutZero("GROESSE", m_iGroesseInGG);
                        m_WVIMPKAS.Put("GROESSETXT", m_strGroessentext);
                        m_WVIMPKAS.Put("MENGE", m_iMenge);
                        m_WVIMPKAS.Put("MENGE_ORG", m_iMengeOrg);
                        m_WVIMPKAS.Put("MENGE_SOLL", m_iMengeSoll);
                        m_WVIMPKAS.Put("MESOLL_ORG", m_iMengeSollOrg);
                        m_WVIMPKAS.Put("MENGE_GEBU", m_iMengeGebucht);

                        m_WVIMPKAS.Put("DATUM", m_strDatum);
                        m_WVIMPKAS.Put("ZEIT", m_strZeit);
                        m_WVIMPKAS.Put("ART", m_strArt);
                        m_WVIMPKAS.Put("TRANS_ID", m_strTransaktionsID);
                        m_WVIMPKAS.Put("PERSNR", m_strPersonalNr);

                        m_WVIMPKAS.Put("ALT_FIL1", m_strAlternativFiliale1);
                        m_WVIMPKAS.Put("AF1_MENGE", m_iAlternativFiliale1Menge);
                        m_WVIMPKAS.Put("AF1_VERSNR", m_strAlternativFiliale1VerschiebeNr);

                        m_WVIMPKAS.Put("ALT_FIL2", m_strAlternativFiliale2);
                        m_WVIMPKAS.Put("AF2_MENGE", m_iAlternativFiliale2Menge);
                        m_WVIMPKAS.Put("AF2_VERSNR", m_strAlternativFiliale2VerschiebeNr);

                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                        m_WVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                        // FEHLER is written as Math.Abs of the member, which is 0 for a new row.
                        m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));

                        m_WVIMPKAS.SetAutoAZ(true);
                        m_WVIMPKAS.SchreibeAZ();
                        m_WVIMPKAS.unlock();
                    }
                    else
                    { iRC = -5; break; }

                    // Reached only after the row has been written. Hands the new ID to the caller
                    // and returns 0.
                    strID = m_strID;
                    iRC = 0;
                    break;
                }
            }

            return iRC;
        }
        /// <summary>
        /// Adds a follow-up WVIMPKAS row for the part of dbQuelle's current row that was not
        /// booked. It returns 0 with the new ID in strID, or a negative code from the same set as
        /// insert. Identifying columns are copied, MENGE is lowered by iMengeGebucht, ANZ_BUCH is
        /// set to 1, GEBUCHT to false and FEHLER to the given code. Example: a row with MENGE 5 of
        /// which 3 were booked gives a new row with MENGE 2.
        /// </summary>
        private static int erzeugeFehlerDS(ref string strID, ref TaldeVik.DBDatei dbQuelle, int iMengeGebucht, Misc.BackOfficeFehlerCode iFehler)
        {
            string strNewID = string.Empty;

            // Uses its own handle, so the caller's handle and its current row are only read, never
            // moved.
            TaldeVik.DBDatei dbWVIMPKAS = new TaldeVik.DBDatei("WVIMPKAS");
            if (dbWVIMPKAS.isValid() == false) return -2;
            if (dbWVIMPKAS.select("WVIMPKID") != TaldeVik.DBCode.__r4success) return -3;

            // Unlike insert, there is a single attempt: an invalid counter returns -6 at once.
            using (MiroRo.Misc.AI_Zaehler zaehler = new MiroRo.Misc.AI_Zaehler(MiroRo.Misc.AI_Zaehler.ZAEHLER_ID.BACKOFF_WV, true)) {
                if (!zaehler.istGueltig())
                {
                    return -6;
                }
                int iNewID = getNextID(zaehler);
                if (iNewID > 0)
                {
                    // Same zero padding to the ID width as in insert.
                    strNewID = string.Format(String.Format("{{0:D0{0}}}", dbWVIMPKAS.GetFeldLen("ID")), iNewID);

                    if (dbWVIMPKAS.NeuAppend() != TaldeVik.DBCode.__r4success)
                    {
                        zaehler.UnLockZaehler();
                        return -4; //fast schiefgelaufen!
                    }

                    dbWVIMPKAS.Put("ID", strNewID);
                    dbWVIMPKAS.flush();

                    zaehler.UnLockZaehler();

                    dbWVIMPKAS.SetAutoAZ(false);
                    // Every value comes from dbQuelle's current row, so callers invoke this right
                    // after unlocking the row being split, while the handle still points at it.
                    dbWVIMPKAS.Put("KASSE", dbQuelle.GetStr("KASSE"));
                    // VERSCHI_NR is copied only for BA and BE rows. AU and EI follow-up rows start
                    // without a transfer number.
                    if ((dbQuelle.GetStr("ART") == ART_BestaetigungAusgang) || (dbQuelle.GetStr("ART") == ART_BestaetigungEingang))
                        dbWVIMPKAS.Put("VERSCHI_NR", dbQuelle.GetTrim("VERSCHI_NR"));
                    dbWVIMPKAS.Put("VERSNR_ORG", dbQuelle.GetTrim("VERSNR_ORG"));
                    dbWVIMPKAS.Put("NUMMER", dbQuelle.GetTrim("NUMMER"));
                    dbWVIMPKAS.Put("LAUFNR", dbQuelle.GetStr("LAUFNR"));
                    dbWVIMPKAS.Put("IARTNR", dbQuelle.GetTrim("IARTNR"));
                    dbWVIMPKAS.Put("ARTIKELNR", dbQuelle.GetTrim("ARTIKELNR"));

                    dbWVIMPKAS.Put("FILIALE", dbQuelle.GetStr("FILIALE"));
                    dbWVIMPKAS.Put("VONFILIALE", dbQuelle.GetStr("VONFILIALE"));
                    dbWVIMPKAS.Put("ANFILIALE", dbQuelle.GetStr("ANFILIALE"));

                    dbWVIMPKAS.PutZero("GROESSE", dbQuelle.GetInt("GROESSE"));
                    dbWVIMPKAS.Put("GROESSETXT", dbQuelle.GetTrim("GROESSETXT"));
                    // MENGE is the source amount minus what was booked, while MENGE_ORG keeps the
                    // original amount.
                    dbWVIMPKAS.Put("MENGE", dbQuelle.GetInt("MENGE") - iMengeGebucht);
                    dbWVIMPKAS.Put("MENGE_ORG", dbQuelle.GetInt("MENGE_ORG"));
                    // For BA and BE, the target amount is lowered by the same booked part and its
                    // original is carried over.
                    if ((dbQuelle.GetStr("ART") == ART_BestaetigungAusgang) || (dbQuelle.GetStr("ART") == ART_BestaetigungEingang)) {
                        dbWVIMPKAS.Put("MENGE_SOLL", dbQuelle.GetInt("MENGE_SOLL") - iMengeGebucht);
                        dbWVIMPKAS.Put("MESOLL_ORG", dbQuelle.GetInt("MESOLL_ORG"));
                    }

                    dbWVIMPKAS.Put("DATUM", dbQuelle.GetStr("DATUM"));
                    dbWVIMPKAS.Put("ZEIT", dbQuelle.GetStr("ZEIT"));
                    dbWVIMPKAS.Put("ART", dbQuelle.GetTrim("ART"));
                    dbWVIMPKAS.Put("TRANS_ID", dbQuelle.GetTrim("TRANS_ID"));
                    dbWVIMPKAS.Put("PERSNR", dbQuelle.GetTrim("PERSNR"));

                    // ANZ_BUCH starts at 1, so the new row already counts one attempt towards the
                    // WV_FehlerBuchen limit.
                    dbWVIMPKAS.Put("ANZ_BUCH", 1);
                    dbWVIMPKAS.Put("GEBUCHT", false);
                    // The code is stored as its positive number, as elsewhere for FEHLER.
                    dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32(iFehler)));
                    dbWVIMPKAS.SetAutoAZ(true);
                    dbWVIMPKAS.SchreibeAZ();
                    dbWVIMPKAS.unlock();
                    strID = strNewID;
                    return 0;
                }
                else
                {
                    // This path runs when no ID could be obtained. No record was appended, so it
                    // only unlocks before returning -5.
                    dbWVIMPKAS.unlock();

                    return -5;
                }
            }
        }
        /// <summary>
        /// Works out the next ID number and stores a positive result in the counter. It returns 0
        /// when the table cannot be opened or the last ID is blank, which callers turn into -5.
        /// Normally it takes the larger of the last ID plus one and the counter plus one, reading
        /// the last row by the WVIMPKID index.
        /// </summary>
        protected static int getNextID(MiroRo.Misc.AI_Zaehler zaehler)
        {
            int iResult = 0;

            TaldeVik.DBDatei dbWVIMPKAS = new TaldeVik.DBDatei("WVIMPKAS");
            // 0 here stores nothing in the counter and makes callers report -5.
            if (dbWVIMPKAS.isValid() == false) return iResult;
            dbWVIMPKAS.select("WVIMPKID");

            //Versuchen den letzten satz zu nehmen
            if (dbWVIMPKAS.bottom() != TaldeVik.DBCode.__r4success || dbWVIMPKAS.deleted())
            {
                // Empty table or deleted last row: the result is 1, or the counter plus one when
                // the counter is below the largest ID that fits. Example with ID width 6: the
                // maximum is 999999, so a counter of 41 gives 42 and a counter of 999999 gives 1.
                iResult = 1;
                int iZaehler = zaehler.HoleZaehler();
                // The largest ID is 10 to the power of the column width, minus one.
                int iMaxId = Convert.ToInt32(Math.Pow(10.0D, (double)dbWVIMPKAS.GetFeldLen("ID")) - 1.0D);
                if (iZaehler + 1 > iResult && iZaehler < iMaxId)
                    iResult = iZaehler + 1;
            }
            else
            {
                // A blank ID in the last row leaves the result at 0.
                string strTemp = dbWVIMPKAS.GetStr("ID");
                if (strTemp.Trim() != string.Empty)
                {
                    int iMaxId = Convert.ToInt32(Math.Pow(10.0D, (double)dbWVIMPKAS.GetFeldLen("ID")) - 1.0D);
                    int iZaehler = zaehler.HoleZaehler();
                    // Convert.ToInt32 parses the zero-padded text, so 000042 gives the candidate
                    // 43. A higher counter wins.
                    iResult = Convert.ToInt32(strTemp) + 1;
                    if (iZaehler + 1 > iResult)
                        iResult = iZaehler + 1;
                    // Above the width limit, the code looks for the first gap, starting from the
                    // lowest ID. Example: IDs 1, 2, 3, 5 give 4. If the lowest ID is 2, the result
                    // is 1, because the scan starts with a previous ID of 0.
                    if (iResult > iMaxId)
                    {
                        dbWVIMPKAS.HISTop();
                        if (!dbWVIMPKAS.eof())
                        {
                            int iTmpID = 0;
                            int iTmpLastID = 0;
                            do
                            {
                                iTmpID = Convert.ToInt32(dbWVIMPKAS.GetStr("ID"));
                                if (iTmpID > (iTmpLastID + 1))
                                {
                                    iResult = iTmpLastID + 1;
                                    break;
                                }
                                else iTmpLastID = iTmpID;
                                dbWVIMPKAS.HISSkip();
                            } while (!dbWVIMPKAS.eof());
                        }
                    }
                }
            }
            // The counter is updated only with a positive result, so the next caller starts above
            // it.
            if (iResult > 0)  zaehler.PutZaehler(iResult);

            // Closes and releases the private handle, leaving the instance handles untouched.
            dbWVIMPKAS.close();
            dbWVIMPKAS.Dispose();

            return iResult;
        }

        //---------------------------------------------------------
        // buchen
        //---------------------------------------------------------
        public Misc.BackOfficeFehlerCode buchen(ref MiroRo.Umlagern.AI_Umlager Umlager, List<string> listIDs, DateTime dtProtokolldatum)
        {
            // Drops the list of row IDs that were booked together.
            List<string> listBuchIDs;
            return buchen(ref Umlager, listIDs, out listBuchIDs, dtProtokolldatum);
        }
        public Misc.BackOfficeFehlerCode buchen(ref MiroRo.Umlagern.AI_Umlager Umlager, List<string> listIDs, out List<string> listBuchIDs, DateTime dtProtokolldatum)
        {
            // Takes all switches from the shared settings. The booking limit and the day limit
            // apply only when WV_FehlerBuchen or WV_TageBuchen is above 0, and ANZ_BUCH is raised
            // on each counted attempt.
            return buchen(ref Umlager, listIDs, out listBuchIDs, dtProtokolldatum, m_BackofficeToolSettings.WV_UmlagerungOhneBestandBuchen, m_BackofficeToolSettings.WV_BestaetigungAnnahmeAnforderungOhneBestandBuchen,
                m_BackofficeToolSettings.WV_BestaetigungAnnahmeUmlagerungOhneBestandBuchen, m_BackofficeToolSettings.WV_MonatsabschlussBeachten, (m_BackofficeToolSettings.WV_FehlerBuchen > 0),
                (m_BackofficeToolSettings.WV_TageBuchen > 0), true);

        }
        public Misc.BackOfficeFehlerCode buchen(ref MiroRo.Umlagern.AI_Umlager Umlager, List<string> listIDs, DateTime dtProtokolldatum, bool bUmlagerungOhneBestandBuchen, bool bBestaetigungAnnahmeAnforderungOhneBestandBuchen,
            bool bBestaetigungAnnahmeUmlagerungOhneBestandBuchen, bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, bool bTageBeachten, bool bBuchungsanzahlHochsetzen)
        {
            // Same as the overload above with explicit switches, without returning the booked IDs.
            List<string> listBuchIDs;
            return buchen(ref Umlager, listIDs, out listBuchIDs, dtProtokolldatum, bUmlagerungOhneBestandBuchen, bBestaetigungAnnahmeAnforderungOhneBestandBuchen,
                bBestaetigungAnnahmeUmlagerungOhneBestandBuchen, bMonatsabschlussBeachten, bBuchungsgrenzeBeachten, bTageBeachten, bBuchungsanzahlHochsetzen);
        }
        /// <summary>
        /// Books this row together with the rows that belong to it and returns the resulting code,
        /// which also ends up in m_iFehler and FEHLER. A non-null listIDs limits which other rows
        /// may join. listBuchIDs returns the rows gathered by the non-getSalamander paths,
        /// including this one. The switches turn the booking without stock, the closing-month,
        /// booking-limit and day-limit checks on or off, and decide whether ANZ_BUCH is raised.
        /// </summary>
        public Misc.BackOfficeFehlerCode buchen(ref MiroRo.Umlagern.AI_Umlager Umlager, List<string> listIDs, out List<string> listBuchIDs, DateTime dtProtokolldatum, bool bUmlagerungOhneBestandBuchen,
            bool bBestaetigungAnnahmeAnforderungOhneBestandBuchen, bool bBestaetigungAnnahmeUmlagerungOhneBestandBuchen, bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, bool bTageBeachten, bool bBuchungsanzahlHochsetzen)
        {
            string strTemp=string.Empty, sArtikel, sArtikelSatz, sArtikel2;
            int iGroesseIdx = 0;
            bool bTest;
            int iUmlGr, iGrVon;
            Misc.BackOfficeFehlerCode iFehler = Misc.BackOfficeFehlerCode.OK;
            bool bSalamander;
            int iArtikelLen;
            string sTmpGrBez, sTmpGrBezNum;
            string strKasseAF1 = string.Empty;
            string strKasseAF2 = string.Empty;

            // rg sums amounts per size over all rows joined to this booking. Index i holds size i
            // + 1.
            int iIndexMax = MiroRo.Misc.AI_Einstellungen.MaxGroesse;
            int[] rg = new int[iIndexMax];
            // Running amount that no stock has yet been found for.
            int iMengeInVonFilAuf = 0, iGeschMengeInVonFilAuf;

            // Numbers of all transfers touched. In the getSalamander path a non-empty list is what
            // decides success.
            List<string> listVerschiebungsIDs = new List<string>();

            listBuchIDs = new List<string>();
            // A row that was never loaded or inserted cannot be booked and returns UNDEFINIERT
            // without locking.
            if (!istPersistent())
                return Misc.BackOfficeFehlerCode.UNDEFINIERT;

            // An already booked row returns OK without taking a lock or writing anything.
            if (m_bIstGebucht)
                return Misc.BackOfficeFehlerCode.OK;

            bSalamander = m_Einstellungen.getSalamander();
            iArtikelLen = m_Einstellungen.getArtikelLen();

            // From here on the row stays locked until an exit unlocks it. Most error exits below
            // follow the same steps: set m_iFehler, write Math.Abs of it to FEHLER, add one to
            // ANZ_BUCH when bBuchungsanzahlHochsetzen is true, unlock, and return the code. A
            // failed lock returns DatensatzGesperrt without writing.
            if(!m_WVIMPKAS.HISLock())
            {
                iFehler = Misc.BackOfficeFehlerCode.DatensatzGesperrt;
                return iFehler;
            }

            // The limit check does not count as an attempt: it writes FEHLER but leaves ANZ_BUCH
            // unchanged. Example: with WV_FehlerBuchen 3, a row with three attempts is refused.
            if(bBuchungsgrenzeBeachten && m_BackofficeToolSettings.WV_FehlerBuchen > 0 && m_iAnzahlBuchungen >= m_BackofficeToolSettings.WV_FehlerBuchen)
            {
                iFehler = Misc.BackOfficeFehlerCode.BuchungsgrenzeUeberschritten;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                m_WVIMPKAS.unlock();
                return iFehler;
            }            

            // The sending branch must be valid. Its getMandant value is kept for the article
            // lookup of rows that are not EI.
            using (MiroRo.Basisdaten.AI_Filiale Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(m_strVonFiliale)) {
                if (!Filiale.istGueltig()) {
                    iFehler = Misc.BackOfficeFehlerCode.FilialeFalsch;
                    m_iFehler = Convert.ToInt32((iFehler));
                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                    if (bBuchungsanzahlHochsetzen)
                    {
                        m_iAnzahlBuchungen++;
                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                    }
                    m_WVIMPKAS.unlock();
                    return iFehler;
                }
                sTmpGrBezNum = Filiale.getMandant();
                Filiale.getFirma();
            }

            // The two branches must differ. Equal values are reported as AnFilialeFalsch without a
            // lookup.
            if (m_strAnFiliale != m_strVonFiliale)
            {
                using (MiroRo.Basisdaten.AI_Filiale Filiale = MiroRo.Basisdaten.AI_Filiale.getObject(m_strAnFiliale))
                {
                    if (!Filiale.istGueltig())
                    {
                        iFehler = Misc.BackOfficeFehlerCode.AnFilialeFalsch;
                        m_iFehler = Convert.ToInt32((iFehler));
                        m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                        if (bBuchungsanzahlHochsetzen)
                        {
                            m_iAnzahlBuchungen++;
                            m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                        }
                        m_WVIMPKAS.unlock();
                        return iFehler;
                    }
                    sTmpGrBez = Filiale.getMandant();
                    Filiale.getFirma();
                }
            }
            else
            {
                iFehler = Misc.BackOfficeFehlerCode.AnFilialeFalsch;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                if (bBuchungsanzahlHochsetzen)
                {
                    m_iAnzahlBuchungen++;
                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                }
                m_WVIMPKAS.unlock();
                return iFehler;
            }

            // EI rows look up the article with the receiving branch's getMandant value, all other
            // rows with the sending branch's value.
            if (m_strArt == s_strART_Eingang)
                strTemp = sTmpGrBez;
            else
                strTemp = sTmpGrBezNum;

            DateTime dtBuchungsdatum;
            try
            {
                // DATUM must start with yyyyMMdd: characters 0 to 3 give the year, 4 and 5 the
                // month, 6 and 7 the day. A short or non-numeric value, or an impossible date,
                // throws and is reported as BuchungsdatumUngueltig.
                dtBuchungsdatum = new DateTime(Convert.ToInt32(m_strDatum.Substring(0, 4)), Convert.ToInt32(m_strDatum.Substring(4, 2)), Convert.ToInt32(m_strDatum.Substring(6, 2)));
            }
            catch
            {
                iFehler = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                if (bBuchungsanzahlHochsetzen)
                {
                    m_iAnzahlBuchungen++;
                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                }
                m_WVIMPKAS.unlock();
                return iFehler;
            }
            // A booking date after today is refused. The next two checks use the same code for a
            // date older than the day limit and for a date in a closed month.
            if (dtBuchungsdatum > DateTime.Today)
            {
                iFehler = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                if (bBuchungsanzahlHochsetzen)
                {
                    m_iAnzahlBuchungen++;
                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                }
                m_WVIMPKAS.unlock();
                return iFehler;
            }
            // DateTime.Now includes the clock time, so with WV_TageBuchen 7, a date exactly seven
            // days back is already before the limit on any run after midnight.
            if (bTageBeachten && dtBuchungsdatum < DateTime.Now.AddDays(-1 * m_BackofficeToolSettings.WV_TageBuchen))
            {
                iFehler = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                if (bBuchungsanzahlHochsetzen)
                {
                    m_iAnzahlBuchungen++;
                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                }
                m_WVIMPKAS.unlock();
                return iFehler;
            }
            // Active only with bMonatsabschlussBeachten; the check itself is in
            // Misc.MonatsabschlussFehler.
            if (bMonatsabschlussBeachten && MonatsabschlussFehler(dtBuchungsdatum))
            {
                iFehler = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                if (bBuchungsanzahlHochsetzen)
                {
                    m_iAnzahlBuchungen++;
                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                }
                m_WVIMPKAS.unlock();
                return iFehler;
            }
            
            // getArtikelGroesse also loads m_Artikel. Its result holds the six-character IArtNr,
            // followed by a two-digit size index when a size was found.
            sTmpGrBezNum = Misc.getArtikelGroesse(ref m_Artikel, m_strIArtNr, m_iGroesseInGG, m_strArtikelNr, m_strGroessentext, bSalamander, strTemp, iArtikelLen);

            if (sTmpGrBezNum.Length >= 6)
            {
                // If the lookup returned a different IArtNr or size, the row is corrected in
                // memory and in the table before the checks go on.
                if (sTmpGrBezNum.Substring(0, 6) != m_strIArtNr)
                {
                    m_strIArtNr = sTmpGrBezNum.Substring(0, 6);
                    m_WVIMPKAS.Put("IARTNR", sTmpGrBezNum.Substring(0, 6));
                }
                // Example: IArtNr 100200 with size 7 expects 10020007, so a result of 10020009
                // sets GROESSE to 9.
                if (sTmpGrBezNum.Length == 8 && sTmpGrBezNum != String.Format("{0}{1:D02}", m_strIArtNr, m_iGroesseInGG))
                {
                    m_iGroesseInGG = Convert.ToInt32(sTmpGrBezNum.Substring(6));
                    m_WVIMPKAS.Put("GROESSE", sTmpGrBezNum.Substring(6));
                }
            }

            // The article must be valid and match the first six characters. The result must also
            // carry a size inside getGrVon..getGrBis. Otherwise the row gets GroesseFalsch or
            // ArtikelFalsch.
            if (sTmpGrBezNum.Length >= 6 && m_Artikel.istGueltig() && sTmpGrBezNum.Substring(0, 6) == m_Artikel.getIArtNr())
            {
                sArtikel = m_Artikel.getIArtNr();
                if (sTmpGrBezNum.Length == 8)
                {
                    iGroesseIdx = Convert.ToInt32(sTmpGrBezNum.Substring(6));
                    if (iGroesseIdx < m_Artikel.getGrVon() || iGroesseIdx > m_Artikel.getGrBis())
                    {
                        iFehler = Misc.BackOfficeFehlerCode.GroesseFalsch;
                        m_iFehler = Convert.ToInt32((iFehler));
                        m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                        if (bBuchungsanzahlHochsetzen)
                        {
                            m_iAnzahlBuchungen++;
                            m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                        }
                        m_WVIMPKAS.unlock();
                        return iFehler;
                    }
                }
                else
                {
                    iFehler = Misc.BackOfficeFehlerCode.GroesseFalsch;
                    m_iFehler = Convert.ToInt32((iFehler));
                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                    if (bBuchungsanzahlHochsetzen)
                    {
                        m_iAnzahlBuchungen++;
                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                    }
                    m_WVIMPKAS.unlock();
                    return iFehler;
                }
            }
            else
            {
                iFehler = Misc.BackOfficeFehlerCode.ArtikelFalsch;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                if (bBuchungsanzahlHochsetzen)
                {
                    m_iAnzahlBuchungen++;
                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                }
                m_WVIMPKAS.unlock();
                return iFehler;
            }

            // A negative amount is refused for every ART. Zero is refused only for AU and EI, so
            // BA and BE rows with 0 go on.
            if (m_iMenge < 0 || (m_iMenge == 0 && (m_strArt == ART_Ausgang || m_strArt == ART_Eingang)))
            {
                iFehler = Misc.BackOfficeFehlerCode.MengeUngueltig;
                m_iFehler = Convert.ToInt32((iFehler));
                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                if (bBuchungsanzahlHochsetzen)
                {
                    m_iAnzahlBuchungen++;
                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                }
                m_WVIMPKAS.unlock();
                return iFehler;
            }

            // The till's alternative branches are considered only when KassUml() is 1, the row is
            // AU and KASSE is not empty. Otherwise strKasseAF1 and strKasseAF2 stay empty, which
            // turns off every later use of them.
            if (m_strKasse != string.Empty && MiroRo.Misc.AI_Einstellungen.KassUml() == 1 && m_strArt == ART_Ausgang)
            {
                using (MiroRo.Basisdaten.AI_Kasse Kasse = MiroRo.Basisdaten.AI_Kasse.getObject(m_strKasse))
                {
                    if (Kasse.isValid())
                    {
                        if (Kasse.getAlternativFiliale1().Trim() != string.Empty)
                        {
                            // Each validity window is compared as yyyyMMdd text, so string order
                            // equals date order. An empty from or to value leaves that side of the
                            // window open.
                            if (Kasse.getAlternativFiliale1VonDatum().Trim() == string.Empty || string.Compare(Kasse.getAlternativFiliale1VonDatum(), dtBuchungsdatum.ToString("yyyyMMdd")) <= 0)
                            {
                                if (Kasse.getAlternativFiliale1BisDatum().Trim() == string.Empty || string.Compare(Kasse.getAlternativFiliale1BisDatum(), dtBuchungsdatum.ToString("yyyyMMdd")) >= 0)
                                {
                                    strKasseAF1 = Kasse.getAlternativFiliale1();
                                }
                            }
                        }
                        if (Kasse.getAlternativFiliale2().Trim() != string.Empty)
                        {
                            if (Kasse.getAlternativFiliale2VonDatum().Trim() == string.Empty || string.Compare(Kasse.getAlternativFiliale2VonDatum(), dtBuchungsdatum.ToString("yyyyMMdd")) <= 0)
                            {
                                if (Kasse.getAlternativFiliale2BisDatum().Trim() == string.Empty || string.Compare(Kasse.getAlternativFiliale2BisDatum(), dtBuchungsdatum.ToString("yyyyMMdd")) >= 0)
                                {
                                    strKasseAF2 = Kasse.getAlternativFiliale2();
                                }
                            }
                        }
                    }

                }                
            }

            // Matching against existing transfers by size, used when getSalamander() is true. The
            // rest of the method is the alternative path.
            if (bSalamander)
            {
                int iIsoJahr = dtBuchungsdatum.Year;
                int iIsoMonat = dtBuchungsdatum.Month;
                int iIsoTag = dtBuchungsdatum.Day;
                int iIsoHour = DateTime.Now.Hour;
                int iIsoMin = DateTime.Now.Minute;
                // Booking date with the current clock time, used for the transfers created below.
                DateTime dtProtDatum = new DateTime(iIsoJahr, iIsoMonat, iIsoTag, iIsoHour, iIsoMin, DateTime.Now.Second );

                // Rows joined to this booking, keyed by ID. Only the keys are used later, to mark
                // the other rows as booked.
                Dictionary<string, string> dictKnoten = new Dictionary<string, string>();
                dictKnoten.Add(m_strID, m_strNummer);
                // iGroesseIdx still holds the size checked above, so this row's amount goes into
                // its own size slot.
                rg[iGroesseIdx - 1] += m_iMenge;

                //suchen nach weiteren Sätzen für den selben Tag und den selben Knoten
                TaldeVik.DBDatei dbWVIMPKAS = new TaldeVik.DBDatei("WVIMPKAS");
                // A private handle on the same table, ordered by the WVIMPKAS index. The seek on
                // branch plus NUMMER starts the run of rows for this till document, and the loop
                // stops when either value changes.
                dbWVIMPKAS.select("WVIMPKAS");
                dbWVIMPKAS.HISSeek(m_strFiliale + m_strNummer);
                while (!dbWVIMPKAS.eof() && (dbWVIMPKAS.GetStr("FILIALE") == m_strFiliale && dbWVIMPKAS.GetTrim("NUMMER") == m_strNummer))
                {
                    // A sibling must have a different ID, the same sending and receiving branch,
                    // DATUM and ART, and a positive amount. It must also be in listIDs when one is
                    // given, and not yet booked.
                    if (dbWVIMPKAS.GetStr("ID") != m_strID && dbWVIMPKAS.GetStr("VONFILIALE") == m_strVonFiliale && dbWVIMPKAS.GetStr("ANFILIALE") == m_strAnFiliale && 
                        dbWVIMPKAS.GetStr("DATUM") == m_strDatum && dbWVIMPKAS.GetStr("ART") == m_strArt && dbWVIMPKAS.GetInt("MENGE") > 0)
                    {
                        if (listIDs == null || listIDs.Contains(dbWVIMPKAS.GetTrim("ID")))
                        {
                            if (!dbWVIMPKAS.GetBool("GEBUCHT"))
                            {
                                sArtikelSatz = dbWVIMPKAS.GetTrim("IARTNR");
                                iGroesseIdx = dbWVIMPKAS.GetInt("GROESSE");
                                // Checks the sibling's article with m_ArtikelTest. When the lookup
                                // differs, the sibling's IArtNr and GROESSE are corrected under
                                // the sibling's own lock.
                                sArtikel2 = Misc.getArtikelGroesse(ref m_ArtikelTest, sArtikelSatz, iGroesseIdx, dbWVIMPKAS.GetTrim("ARTIKELNR"), dbWVIMPKAS.GetTrim("GROESSETXT"), bSalamander, strTemp, iArtikelLen);
                                if (sArtikel2.Length == 8 && sArtikel2 != String.Format("{0}{1:D02}", sArtikelSatz, iGroesseIdx))
                                {
                                    if (dbWVIMPKAS.HISLock())
                                    {
                                        dbWVIMPKAS.Put("IARTNR", sArtikel2.Substring(0, 6));
                                        dbWVIMPKAS.Put("GROESSE", sArtikel2.Substring(6));
                                        dbWVIMPKAS.unlock();
                                    }
                                }

                                // Only siblings of the same article with a size inside this
                                // article's range join, and their amount is added to rg. Siblings
                                // without a size are left out.
                                if (sArtikel2.Length >= 6 && m_ArtikelTest.istGueltig() && sArtikel2.Substring(0, 6) == sArtikel)
                                {
                                    if (sArtikel2.Length == 8)  //es sollen nur Sätze mit Größen übernommen werden
                                    {
                                        iGroesseIdx = Convert.ToInt32(sArtikel2.Substring(6));
                                        if (iGroesseIdx >= m_Artikel.getGrVon() && iGroesseIdx <= m_Artikel.getGrBis())
                                        {
                                            iGeschMengeInVonFilAuf = dbWVIMPKAS.GetInt("MENGE");
                                            dictKnoten.Add(dbWVIMPKAS.GetStr("ID"), dbWVIMPKAS.GetTrim("NUMMER"));
                                            rg[iGroesseIdx - 1] += iGeschMengeInVonFilAuf;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    dbWVIMPKAS.HISSkip();
                }

                //in Verschiebungen ablegen
                List<MiroRo.Umlagern.AI_Umlager.SVerschiebungen> listVerschiebungen;
                // EI books against transfers waiting to be received and AU against transfers
                // waiting to be sent. An EI with no such transfer is refused as
                // WVEingangOhneAusgang before anything is booked.
                if (m_strArt == s_strART_Eingang)
                {
                    listVerschiebungen = Umlager.getAnzunehmendeVerschiebungen(m_strIArtNr, 0, m_strVonFiliale, m_strAnFiliale);
                    if (listVerschiebungen.Count == 0)
                    {
                        dbWVIMPKAS.close();
                        dbWVIMPKAS.Dispose();

                        iFehler = Misc.BackOfficeFehlerCode.WVEingangOhneAusgang;
                        m_iFehler = Convert.ToInt32((iFehler));
                        m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                        if (bBuchungsanzahlHochsetzen)
                        {
                            m_iAnzahlBuchungen++;
                            m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                        }
                        m_WVIMPKAS.unlock();
                        return iFehler;
                    }
                }
                else
                {
                    listVerschiebungen = Umlager.getAbzugebendeVerschiebungen(m_strIArtNr, 0, m_strVonFiliale, m_strAnFiliale);
                }

                // Sorts the transfers oldest first. The key rearranges the dd.MM.yyyy positions of
                // m_strDatum into yyyyMMdd, then appends time and number. SortedDictionary.Add
                // throws if two transfers produce the same key.
                SortedDictionary<string, MiroRo.Umlagern.AI_Umlager.SVerschiebungen> sub = new SortedDictionary<string, MiroRo.Umlagern.AI_Umlager.SVerschiebungen>();
                foreach (MiroRo.Umlagern.AI_Umlager.SVerschiebungen automat in listVerschiebungen)
                {
                    sTmpGrBez = automat.m_strDatum.Substring(6, 4) + automat.m_strDatum.Substring(3, 2) + automat.m_strDatum.Substring(0, 2);
                    sub.Add(sTmpGrBez + automat.m_strZeit + automat.m_strVerSchi_Nr, automat);
                }
                // Fills the transfers in that order, size by size. EI is limited by m_vUnterwegs,
                // AU by m_vSoll minus m_vIst minus m_vUnterwegs. Example: rg holds 4 and the
                // transfer can take 3, so 3 are booked and 1 stays for the next transfer.
                foreach (KeyValuePair<string, MiroRo.Umlagern.AI_Umlager.SVerschiebungen> svPair in sub)
                {
                    MiroRo.Umlagern.AI_Umlager.SVerschiebungen unter = svPair.Value;
                    for (int i = 0; i < iIndexMax; i++)
                    {
                        iUmlGr = rg[i];
                        if (m_strArt == s_strART_Eingang)
                            iGrVon = unter.m_vUnterwegs[i];
                        else
                            iGrVon = unter.m_vSoll[i] - unter.m_vIst[i] - unter.m_vUnterwegs[i];

                        int idiese = Math.Min(iUmlGr, iGrVon);
                        if (idiese > 0)
                        {
                            if (m_strArt == s_strART_Eingang)
                            {
                                // Only a successful call moves the amount. rg shrinks, and the
                                // transfer's arrays are adjusted to match.
                                if (Umlager.EingangAnforderungen(m_strIArtNr, unter.m_strVerSchi_Nr, i + 1, m_strNummer, dtBuchungsdatum, idiese, true))
                                {
                                    rg[i] -= idiese;
                                    unter.m_vIst[i] += idiese;
                                    unter.m_vUnterwegs[i] -= idiese;

                                    if (!listVerschiebungsIDs.Contains(unter.m_strVerSchi_Nr)) listVerschiebungsIDs.Add(unter.m_strVerSchi_Nr);
                                }
                            }
                            else
                            {
                                if (Umlager.versendeAnforderungen(m_strIArtNr, unter.m_strVerSchi_Nr, i + 1, m_strNummer, dtBuchungsdatum, idiese))
                                {
                                    rg[i] -= idiese;
                                    unter.m_vSoll[i] -= idiese;
                                    unter.m_vUnterwegs[i] += idiese;

                                    if (!listVerschiebungsIDs.Contains(unter.m_strVerSchi_Nr)) listVerschiebungsIDs.Add(unter.m_strVerSchi_Nr);
                                }
                            }
                        }
                    }
                }

                // Checks whether any size still has an amount that no transfer took.
                bTest = false;
                for (int i = 0; i < iIndexMax; i++)
                {
                    if (rg[i] > 0)
                    {
                        bTest = true; break;
                    }
                }

                if (bTest)
                {
                    // For EI with a leftover, protocol entries go to the receiving branch, the
                    // sending branch and an empty branch value. The transfers are then tried again
                    // against m_vSoll minus m_vIst, and whatever is still left becomes a new
                    // ArtUmlager transfer.
                    if (m_strArt == s_strART_Eingang)
                    {
                        //Fehlermeldung: Wareneingang ohne Bestellung
                        AI_BackofficeFehlermeldung bofmelo = new AI_BackofficeFehlermeldung(117, 2, 79);
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseWV, dtProtokolldatum, m_strAnFiliale, bofmelo);
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV, dtProtokolldatum, m_strVonFiliale, bofmelo);
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV, dtProtokolldatum, "", bofmelo);

                        //Fehler %1–>%2 Artikel %3 Mehrmenge nach anderen Verschiebungen:
                        bofmelo = new AI_BackofficeFehlermeldung(117, 2, 80, m_strVonFiliale, m_strAnFiliale, MiroRo.Misc.AI_Einstellungen.ArtikelMitMaske(m_Artikel.getArtikel_Nr()));
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseWV, dtProtokolldatum, m_strAnFiliale, bofmelo);
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV, dtProtokolldatum, m_strVonFiliale, bofmelo);
                        Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV, dtProtokolldatum, "", bofmelo);

                        for (int i = 0; i < iIndexMax; i++)
                        {
                            // One message per size that still has a leftover, labelled with the
                            // article's size name at that index.
                            if (rg[i] > 0)
                            {
                                //Fehler %1–>%2 Artikel %3 Größe %4 Mehrmenge %5
                                bofmelo = new AI_BackofficeFehlermeldung(117, 2, 81, m_Artikel.getGroeBezAll()[i], string.Format("{0}", rg[i]));
                                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseWV, dtProtokolldatum, m_strAnFiliale, bofmelo);
                                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV, dtProtokolldatum, m_strVonFiliale, bofmelo);
                                Misc.schreibeProtokollDatei(Misc.BackOfficeProtokollTyp.VerbuchungKasseFremdWV, dtProtokolldatum, "", bofmelo);
                            }
                        }

                        foreach (KeyValuePair<string, MiroRo.Umlagern.AI_Umlager.SVerschiebungen> svPair in sub)
                        {
                            MiroRo.Umlagern.AI_Umlager.SVerschiebungen unter = svPair.Value;
                            for (int i = 0; i < iIndexMax; i++)
                            {
                                iUmlGr = rg[i];
                                iGrVon = unter.m_vSoll[i] - unter.m_vIst[i];

                                int idiese = Math.Min(iUmlGr, iGrVon);
                                if (idiese > 0)
                                {
                                    if (Umlager.EingangAnforderungen(m_strIArtNr, unter.m_strVerSchi_Nr, i + 1, m_strNummer, dtBuchungsdatum, idiese, true))
                                    {
                                        rg[i] -= idiese;
                                        unter.m_vIst[i] += idiese;
                                        unter.m_vSoll[i] -= idiese;

                                        if (!listVerschiebungsIDs.Contains(unter.m_strVerSchi_Nr)) listVerschiebungsIDs.Add(unter.m_strVerSchi_Nr);
                                    }
                                }
                            }
                        }
                        bTest = false;
                        for (int i = 0; i < iIndexMax; i++)
                        {
                            if (rg[i] > 0)
                            {
                                bTest = true; break;
                            }
                        }

                        // Passes the whole rg array, so only sizes still above 0 add to the new
                        // transfer.
                        if (bTest)
                        {
                            if (Umlager.erzeugeWarenverschiebung(m_strIArtNr, Convert.ToInt32(m_strVonFiliale), Convert.ToInt32(m_strAnFiliale), rg, MiroRo.Umlagern.AI_Umlager.ArtUmlager, false, out strTemp, true, false, dtProtDatum))
                            {
                                if (!listVerschiebungsIDs.Contains(strTemp)) listVerschiebungsIDs.Add(strTemp);
                            }
                        }
                    }
                    else
                    {
                        // AU with a leftover creates a new ArtAnforder transfer and sends each
                        // remaining size on it. rg[i] -= rg[i] sets the slot to zero after a
                        // successful send.
                        if (Umlager.erzeugeWarenverschiebung(m_strIArtNr, Convert.ToInt32(m_strVonFiliale), Convert.ToInt32(m_strAnFiliale), rg, MiroRo.Umlagern.AI_Umlager.ArtAnforder, false, out strTemp, false, false, dtProtDatum))
                        {
                            if (!listVerschiebungsIDs.Contains(strTemp)) listVerschiebungsIDs.Add(strTemp);
                            for (int i = 0; i < iIndexMax; i++)
                            {
                                if (rg[i] > 0)
                                {
                                    if (Umlager.versendeAnforderungen(m_strIArtNr, strTemp, i + 1, m_strNummer, dtBuchungsdatum, rg[i]))
                                    {
                                        rg[i] -= rg[i];
                                        if (!listVerschiebungsIDs.Contains(strTemp)) listVerschiebungsIDs.Add(strTemp);
                                    }
                                }
                            }
                        }
                    }
                }

                // Success depends only on whether any transfer was touched. Then the siblings and
                // this row are marked booked; with none touched, this row gets FehlerBeiBuchung.
                if (listVerschiebungsIDs.Count > 0)
                {
                    dbWVIMPKAS.select("WVIMPKID");
                    foreach (string strTmpKnoten in dictKnoten.Keys)
                    {
                        // Siblings get Math.Abs of m_iFehler as it stands before this row is set
                        // to OK, and ANZ_BUCH is raised through AddWert.
                        if (strTmpKnoten != m_strID)
                        {
                            //Datensätze die nicht den angegegebenen Auftrag betreffen - wie einzelbuchung - auf gebucht setzen
                            if (dbWVIMPKAS.HISSeek(strTmpKnoten) == TaldeVik.DBCode.__r4success)
                            {
                                dbWVIMPKAS.HISLock();
                                dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                dbWVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                dbWVIMPKAS.Put("GEBUCHT", true);
                                dbWVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                                dbWVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));
                                dbWVIMPKAS.unlock();
                            }
                        }
                    }

                    // In this path the whole amount counts as booked, with MENGE_GEBU set to
                    // MENGE.
                    m_iMengeGebucht = m_iMenge;
                    m_WVIMPKAS.Put("MENGE_GEBU", m_iMengeGebucht);
                    iFehler = Misc.BackOfficeFehlerCode.OK;
                    m_iFehler = Convert.ToInt32((iFehler));
                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                    m_bIstGebucht = true;
                    m_WVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                    m_WVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                    m_WVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));
                    if (bBuchungsanzahlHochsetzen)
                    {
                        m_iAnzahlBuchungen++;
                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                    }
                    m_WVIMPKAS.unlock();

                    // Adds one MDEKONTR row per touched transfer, unless a row with the same key
                    // already exists.
                    using (TaldeVik.DBDatei dbMDERUECK = new TaldeVik.DBDatei("MDEKONTR"))
                    {
                        dbMDERUECK.select("MDEKONTR");
                        foreach (String strBerichtigungsIfl in listVerschiebungsIDs)
                        {
                            // The key is built from fixed-width parts to match the index: FILIALE,
                            // NUMMER padded to the KONTROLLNR width, ART, then IArtNr plus
                            // transfer number padded to the REF_ID width. Example with width 10:
                            // NUMMER 123 becomes 123 followed by seven spaces.
                            string sLeserID = m_strFiliale;
                            sLeserID += m_strNummer.PadRight(dbMDERUECK.GetFeldLen("KONTROLLNR"));
                            sLeserID += m_strArt;
                            sLeserID += (m_strIArtNr + strBerichtigungsIfl).PadRight(dbMDERUECK.GetFeldLen("REF_ID"));
                            if (dbMDERUECK.HISSeek(sLeserID) != TaldeVik.DBCode.__r4success)
                            {
                                if (dbMDERUECK.NeuAppend() == TaldeVik.DBCode.__r4success)
                                {
                                    dbMDERUECK.HISLock();
                                    dbMDERUECK.Put("FILIALE", m_strFiliale);
                                    dbMDERUECK.Put("KONTROLLNR", m_strNummer);
                                    dbMDERUECK.Put("TYP", m_strArt);
                                    dbMDERUECK.Put("REF_ID", (m_strIArtNr + strBerichtigungsIfl));
                                    dbMDERUECK.Put("DATUM", m_strDatum);
                                    dbMDERUECK.unlock();
                                }
                            }
                        }
                    }
                }
                else
                {
                    iFehler = Misc.BackOfficeFehlerCode.FehlerBeiBuchung;
                    m_iFehler = Convert.ToInt32((iFehler));
                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                    if (bBuchungsanzahlHochsetzen)
                    {
                        m_iAnzahlBuchungen++;
                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                    }
                    m_WVIMPKAS.unlock();
                }

                // The private handle is closed on both outcomes before returning.
                dbWVIMPKAS.close();
                dbWVIMPKAS.Dispose();

                return iFehler;

            }
            else
            {
                // Booking date with the clock time from ZEIT read as HHmmss. A ZEIT shorter than
                // six characters, or not numeric, throws here outside any catch.
                DateTime dtTempDate = new DateTime(dtBuchungsdatum.Year, dtBuchungsdatum.Month, dtBuchungsdatum.Day, Convert.ToInt32(m_strZeit.Substring(0, 2)), Convert.ToInt32(m_strZeit.Substring(2, 2)), Convert.ToInt32(m_strZeit.Substring(4, 2)));
                // Per-size amounts to move from the sending branch and from each alternative
                // branch, with running totals. rgOhneBestand holds the part for which no stock was
                // found.
                int[] iQuellFilialeVerschiebenAn = new int[iIndexMax];
                int iQuellFilialeVerschobeneMenge = 0;
                int[] rgOhneBestand = new int[iIndexMax];
                int[] iAlternativeFilialeAnf1Verschieben = new int[iIndexMax];
                int iAlternativeFilialeAnf1VerschiebeneMenge = 0;
                int[] iAlternativeFilialeAnf2Verschieben = new int[iIndexMax];
                int iAlternativeFilialeAnf2VerschiebeneMenge = 0;

                //Kopfdatensatz suchen
                if (m_WV_KOPF == null) m_WV_KOPF = new TaldeVik.DBDatei("WV_KOPF");
                // Handles are kept in members and reused on later calls. select runs only when the
                // table is valid.
                if (m_WV_KOPF.isValid()) m_WV_KOPF.select("WV_KOPF");

                //Positionsdatensatzdatei öffne
                if (m_WV_POS == null) m_WV_POS = new TaldeVik.DBDatei("WV_POS");
                if (m_WV_POS.isValid()) m_WV_POS.select("WV_POS");


                // Automatic writing on WV_POS is switched off for this whole path, and each
                // position write below calls SchreibeAZ itself.
                m_WV_POS.SetAutoAZ(false);

                // AU and EI create new transfers from till rows. BA confirms sending on an
                // existing transfer of the request kinds, and BE confirms receipt on an existing
                // transfer of six kinds. Any other ART leaves iFehler at OK.
                switch (m_strArt)
                {
                    case s_strART_Ausgang:
                    case s_strART_Eingang:
                        // An AU or EI row must not name a transfer that already has a header. A
                        // hit on IArtNr plus VERSCHI_NR in WV_KOPF gives VerschiebeNrVorhanden.
                        if (m_WV_KOPF.HISSeek(m_strIArtNr + m_strVerschiebeNummer) == TaldeVik.DBCode.__r4success)
                        {
                            iFehler = Misc.BackOfficeFehlerCode.VerschiebeNrVorhanden;
                            m_iFehler = Convert.ToInt32((iFehler));
                            m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                            if (bBuchungsanzahlHochsetzen)
                            {
                                m_iAnzahlBuchungen++;
                                m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                            }
                            m_WVIMPKAS.unlock();
                        }
                        else
                        {
                            int iBaseBestandGES = 0;
                            string strArt;
                            bool bKorrigiereBestand;
                            bool bZeitstempel;

                            // KassUml() picks the transfer kind. 1 and 2 give ArtKassUml with a
                            // time stamp, and 2 also corrects stock. Any other value gives
                            // ArtKassAnf without a time stamp, with getBestaetAnf deciding the
                            // correction.
                            switch (MiroRo.Misc.AI_Einstellungen.KassUml())
                            {
                                case 1:
                                    strArt = MiroRo.Umlagern.AI_Umlager.ArtKassUml;
                                    bKorrigiereBestand = false;
                                    bZeitstempel = true;
                                    break;
                                case 2:
                                    strArt = MiroRo.Umlagern.AI_Umlager.ArtKassUml;
                                    bKorrigiereBestand = true;
                                    bZeitstempel = true;
                                    break;
                                default:
                                    strArt = MiroRo.Umlagern.AI_Umlager.ArtKassAnf;
                                    bKorrigiereBestand = m_Einstellungen.getBestaetAnf();
                                    bZeitstempel = false;
                                    break;
                            }
                            // Stock per size of the sending branch, and of the alternative
                            // branches only for ArtKassUml with a branch found above. These arrays
                            // are drawn down as rows are allocated.
                            int[] rgQuellfiliale = m_Artikel.getBestAll(m_strVonFiliale);
                            int[] rgAlternativeFilialeAnf1 = null;
                            int[] rgAlternativeFilialeAnf2 = null;
                            if (strArt == MiroRo.Umlagern.AI_Umlager.ArtKassUml)
                            {
                                if (strKasseAF1 != string.Empty)
                                {
                                    rgAlternativeFilialeAnf1 = m_Artikel.getBestAll(strKasseAF1);
                                }
                                if (strKasseAF2 != string.Empty)
                                {
                                    rgAlternativeFilialeAnf2 = m_Artikel.getBestAll(strKasseAF2);
                                }
                            }

                            // Joins rows through the WVIMPKKN index on ART, IArtNr, KASSE and
                            // NUMMER. This row matches too and is added to listBuchIDs along with
                            // the others.
                            TaldeVik.DBDatei dbWVIMPKAS = new TaldeVik.DBDatei("WVIMPKAS");
                            dbWVIMPKAS.select("WVIMPKKN");
                            dbWVIMPKAS.HISSeek(m_strArt + m_strIArtNr + m_strKasse + m_strNummer);
                            while (!dbWVIMPKAS.eof() && (dbWVIMPKAS.GetStr("ART") == m_strArt && dbWVIMPKAS.GetStr("IARTNR") == m_strIArtNr
                                && dbWVIMPKAS.GetStr("KASSE") == m_strKasse && dbWVIMPKAS.GetTrim("NUMMER") == m_strNummer))
                            {
                                // Beyond the index key, a row must match both transfer numbers,
                                // both branches and DATUM, and have a positive amount.
                                if (dbWVIMPKAS.GetStr("VERSCHI_NR") == m_strVerschiebeNummer && dbWVIMPKAS.GetStr("VERSNR_ORG") == m_strVerschiebeNummerOrg &&
                                    dbWVIMPKAS.GetStr("VONFILIALE") == m_strVonFiliale && dbWVIMPKAS.GetStr("ANFILIALE") == m_strAnFiliale &&
                                    dbWVIMPKAS.GetStr("DATUM") == m_strDatum && dbWVIMPKAS.GetInt("MENGE") > 0)
                                {
                                    if (listIDs == null || listIDs.Contains(dbWVIMPKAS.GetTrim("ID")))
                                    {
                                        if (!dbWVIMPKAS.GetBool("GEBUCHT"))
                                        {
                                            // Rows whose size lies outside the article's range are
                                            // left out completely, not even listed.
                                            iGroesseIdx = dbWVIMPKAS.GetInt("GROESSE");
                                            if (iGroesseIdx >= m_Artikel.getGrVon() && iGroesseIdx <= m_Artikel.getGrBis())
                                            {
                                                listBuchIDs.Add(dbWVIMPKAS.GetStr("ID"));
                                                iGeschMengeInVonFilAuf = dbWVIMPKAS.GetInt("MENGE");
                                                rg[iGroesseIdx - 1] += iGeschMengeInVonFilAuf;
                                                rgOhneBestand[iGroesseIdx - 1] += iGeschMengeInVonFilAuf;
                                                iMengeInVonFilAuf += iGeschMengeInVonFilAuf;
                                                // ArtKassAnf needs no stock: the whole amount is
                                                // moved from the sending branch and nothing stays in
                                                // rgOhneBestand.
                                                if (strArt == MiroRo.Umlagern.AI_Umlager.ArtKassAnf)
                                                {
                                                    iQuellFilialeVerschiebenAn[iGroesseIdx - 1] += iGeschMengeInVonFilAuf;
                                                    iQuellFilialeVerschobeneMenge += iGeschMengeInVonFilAuf;
                                                    rgOhneBestand[iGroesseIdx - 1] -= iGeschMengeInVonFilAuf;
                                                    iMengeInVonFilAuf -= iGeschMengeInVonFilAuf;
                                                }
                                                else
                                                {
                                                    // ArtKassUml takes stock in a fixed order, each up
                                                    // to what remains: sending branch, then alternative
                                                    // 1, then alternative 2. Whatever is left in
                                                    // rgOhneBestand had no stock. Example: amount 5,
                                                    // sending stock 2, alternative 1 stock 4 gives 2
                                                    // from the sender and 3 from alternative 1.
                                                    iBaseBestandGES = iGeschMengeInVonFilAuf;

                                                    //Bestand der eigentlich Quellfiliale
                                                    if (rgQuellfiliale[iGroesseIdx - 1] > 0)
                                                    {
                                                        int iTemp = Math.Min(iBaseBestandGES, rgQuellfiliale[iGroesseIdx - 1]);
                                                        iBaseBestandGES -= iTemp;
                                                        iQuellFilialeVerschiebenAn[iGroesseIdx - 1] += iTemp;
                                                        iQuellFilialeVerschobeneMenge += iGeschMengeInVonFilAuf;
                                                        rgOhneBestand[iGroesseIdx - 1] -= iTemp;
                                                        iMengeInVonFilAuf -= iTemp;
                                                        rgQuellfiliale[iGroesseIdx - 1] -= iTemp;
                                                    }

                                                    //Bestand der alternativen Filiale 1
                                                    if (iBaseBestandGES > 0 && m_BackofficeToolSettings.WV_BestandAusAlternativFilialen != AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.Aus)
                                                    {
                                                        // The alternative branches are used only when
                                                        // WV_BestandAusAlternativFilialen is not Aus and the
                                                        // branch was found for the booking date.
                                                        if (strKasseAF1 != string.Empty && rgAlternativeFilialeAnf1 != null && rgAlternativeFilialeAnf1[iGroesseIdx - 1] > 0)
                                                        {
                                                            int iTemp = Math.Min(iBaseBestandGES, rgAlternativeFilialeAnf1[iGroesseIdx - 1]);
                                                            iBaseBestandGES -= iTemp;
                                                            iAlternativeFilialeAnf1Verschieben[iGroesseIdx - 1] += iTemp;
                                                            iAlternativeFilialeAnf1VerschiebeneMenge += iTemp;
                                                            rgOhneBestand[iGroesseIdx - 1] -= iTemp;
                                                            iMengeInVonFilAuf -= iTemp;
                                                            rgAlternativeFilialeAnf1[iGroesseIdx - 1] -= iTemp;
                                                        }

                                                        //Bestand der alternativen Filiale 2
                                                        if (strKasseAF2 != string.Empty && rgAlternativeFilialeAnf2 != null && rgAlternativeFilialeAnf2[iGroesseIdx - 1] > 0)
                                                        {
                                                            int iTemp = Math.Min(iBaseBestandGES, rgAlternativeFilialeAnf2[iGroesseIdx - 1]);
                                                            iBaseBestandGES -= iTemp;
                                                            iAlternativeFilialeAnf2Verschieben[iGroesseIdx - 1] += iTemp;
                                                            iAlternativeFilialeAnf2VerschiebeneMenge += iTemp;
                                                            rgOhneBestand[iGroesseIdx - 1] -= iTemp;
                                                            iMengeInVonFilAuf -= iTemp;
                                                            rgAlternativeFilialeAnf2[iGroesseIdx - 1] -= iTemp;
                                                        }                                                        
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                dbWVIMPKAS.HISSkip();
                            }

                            // In InVonFilialeVerschieben mode, the alternative amounts first go to
                            // the sending branch through their own ArtKassUml transfers and then
                            // count as sending-branch amounts. If such a transfer fails, the
                            // amounts stay with the alternative branch.
                            if (strArt == MiroRo.Umlagern.AI_Umlager.ArtKassUml)
                            {
                                if (m_BackofficeToolSettings.WV_BestandAusAlternativFilialen == AI_BackOfficeSettings.WV_BestandAusAlternativFilialenModus.InVonFilialeVerschieben)
                                {
                                    if (iAlternativeFilialeAnf1VerschiebeneMenge > 0)
                                    {
                                        //Warenverchiebungen auf Artikel anlegen
                                        string strWVKopfIDTmp = null;
                                        if (Umlager.erzeugeWarenverschiebung(m_strIArtNr, Convert.ToInt32(strKasseAF1), Convert.ToInt32(m_strVonFiliale), iAlternativeFilialeAnf1Verschieben, MiroRo.Umlagern.AI_Umlager.ArtKassUml, false, out strWVKopfIDTmp, true, false, dtTempDate))
                                        {
                                            Umlager.setBemerkung(m_strIArtNr + strWVKopfIDTmp, string.Format("WV Kasse {0} an Filiale {1} (VerschiebeNr {2})", m_strKasse, m_strAnFiliale, m_strVerschiebeNummerOrg));
                                            for (int i = 0; i < iIndexMax; i++)
                                            {
                                                iUmlGr = iAlternativeFilialeAnf1Verschieben[i];
                                                if (iUmlGr > 0)
                                                {
                                                    iQuellFilialeVerschiebenAn[i] += iUmlGr;
                                                    iQuellFilialeVerschobeneMenge += iUmlGr;
                                                    iAlternativeFilialeAnf1Verschieben[i] -= iUmlGr;
                                                    iAlternativeFilialeAnf1VerschiebeneMenge -= iUmlGr;
                                                }
                                            }
                                        }
                                    }
                                    if (iAlternativeFilialeAnf2VerschiebeneMenge > 0)
                                    {
                                        //Warenverchiebungen auf Artikel anlegen
                                        string strWVKopfIDTmp = null;
                                        if (Umlager.erzeugeWarenverschiebung(m_strIArtNr, Convert.ToInt32(strKasseAF2), Convert.ToInt32(m_strVonFiliale), iAlternativeFilialeAnf2Verschieben, MiroRo.Umlagern.AI_Umlager.ArtKassUml, false, out strWVKopfIDTmp, true, false, dtTempDate))
                                        {
                                            Umlager.setBemerkung(m_strIArtNr + strWVKopfIDTmp, string.Format("WV Kasse {0} an Filiale {1} (VerschiebeNr {2})", m_strKasse, m_strAnFiliale, m_strVerschiebeNummerOrg));
                                            for (int i = 0; i < iIndexMax; i++)
                                            {
                                                iUmlGr = iAlternativeFilialeAnf2Verschieben[i];
                                                if (iUmlGr > 0)
                                                {
                                                    iQuellFilialeVerschiebenAn[i] += iUmlGr;
                                                    iQuellFilialeVerschobeneMenge += iUmlGr;
                                                    iAlternativeFilialeAnf2Verschieben[i] -= iUmlGr;
                                                    iAlternativeFilialeAnf2VerschiebeneMenge -= iUmlGr;
                                                }
                                            }
                                        }
                                    }
                                }

                                // A leftover without stock is still booked only when negative
                                // stock is off and bUmlagerungOhneBestandBuchen is set. Stock is
                                // raised by the missing amounts at one branch, and the amounts are
                                // then added to that branch's array.
                                if (iMengeInVonFilAuf > 0 && !m_Einstellungen.getMinusBestand() && bUmlagerungOhneBestandBuchen)
                                {
                                    string strFiliOhneBestand = string.Empty;
                                    int iInArtDiseFilOhneBestand = 0;
                                    string strBemerkungKorrektur = string.Empty;
                                    int[] arrAnArtikel;

                                    // The branch chosen is the first that already supplies
                                    // something, in the order sending, alternative 1, alternative
                                    // 2. When none does, the sending branch is used.
                                    if (iQuellFilialeVerschobeneMenge > 0)
                                    {
                                        strFiliOhneBestand = m_strVonFiliale;
                                        iInArtDiseFilOhneBestand = 0;
                                        strBemerkungKorrektur = string.Format(String.Format("WV Kasse {0} an Fil {1} (VerschiebeNr {2})", m_strKasse, m_strAnFiliale, m_strVerschiebeNummerOrg));
                                        arrAnArtikel = iQuellFilialeVerschiebenAn;
                                    }
                                    else if (iAlternativeFilialeAnf1VerschiebeneMenge > 0)
                                    {
                                        strFiliOhneBestand = strKasseAF1;
                                        iInArtDiseFilOhneBestand = 1;
                                        strBemerkungKorrektur = string.Format("WV Kasse {0} Fil {1} an {2} (VerschiebeNr {3})", m_strKasse, m_strVonFiliale, m_strAnFiliale, m_strVerschiebeNummerOrg);
                                        arrAnArtikel = iAlternativeFilialeAnf1Verschieben;
                                    }
                                    else if (iAlternativeFilialeAnf2VerschiebeneMenge > 0)
                                    {
                                        strFiliOhneBestand = strKasseAF2;
                                        iInArtDiseFilOhneBestand = 2;
                                        strBemerkungKorrektur = string.Format("WV Kasse {0} Fil {1} an {2} (VerschiebeNr {3})", m_strKasse, m_strVonFiliale, m_strAnFiliale, m_strVerschiebeNummerOrg);
                                        arrAnArtikel = iAlternativeFilialeAnf2Verschieben;
                                    }
                                    else
                                    {
                                        strFiliOhneBestand = m_strVonFiliale;
                                        iInArtDiseFilOhneBestand = 0;
                                        strBemerkungKorrektur = string.Format(String.Format("WV Kasse {0} an Fil {1} (VerschiebeNr {2})", m_strKasse, m_strAnFiliale, m_strVerschiebeNummerOrg));
                                        arrAnArtikel = iQuellFilialeVerschiebenAn;
                                    }

                                    // After a successful correction, each size with a shortfall is
                                    // moved into the chosen array, counted in its total and
                                    // cleared from rgOhneBestand.
                                    if (m_Artikel.korrigiereBestandDiff(strFiliOhneBestand, rgOhneBestand, strBemerkungKorrektur, "", MiroRo.Artikel.AI_Artikel.BKorrArtXChangeWV, false, false, dtTempDate))
                                    {
                                        for (int i = 0; i < iIndexMax; i++)
                                        {
                                            if (rgOhneBestand[i] > 0)
                                            {
                                                switch (iInArtDiseFilOhneBestand)
                                                {
                                                    case 0: iQuellFilialeVerschobeneMenge += rgOhneBestand[i]; break;
                                                    case 1: iAlternativeFilialeAnf1VerschiebeneMenge += rgOhneBestand[i]; break;
                                                    case 2: iAlternativeFilialeAnf2VerschiebeneMenge += rgOhneBestand[i]; break;
                                                }

                                                arrAnArtikel[i] += rgOhneBestand[i];
                                                iMengeInVonFilAuf -= rgOhneBestand[i];
                                                rgOhneBestand[i] = 0;
                                            }
                                        }
                                    }
                                }
                            }

                            // True when any branch has something to send. Without it, this row
                            // ends as KeinBestand, and the other rows only get FEHLER and ANZ_BUCH
                            // updated.
                            bool bVonFilResBestEingelagert = iQuellFilialeVerschobeneMenge > 0 || iAlternativeFilialeAnf1VerschiebeneMenge > 0 || iAlternativeFilialeAnf2VerschiebeneMenge > 0;

                            // Starts as the row's own number and becomes the new transfer's number
                            // when erzeugeWarenverschiebung succeeds. On failure the array is
                            // cleared, so no row is booked against it.
                            string strQuellFilialeWareVerschiebungskennung = m_strVerschiebeNummer;
                            if (bVonFilResBestEingelagert && iQuellFilialeVerschobeneMenge > 0)
                            {
                                // When the row had no transfer number, the new transfer gets a
                                // note naming the original one.
                                if (!Umlager.erzeugeWarenverschiebung(m_strIArtNr, Convert.ToInt32(m_strVonFiliale), Convert.ToInt32(m_strAnFiliale), iQuellFilialeVerschiebenAn, strArt, false, out strQuellFilialeWareVerschiebungskennung, bZeitstempel, bKorrigiereBestand, dtTempDate))
                                    Array.Clear(iQuellFilialeVerschiebenAn, 0, iIndexMax);
                                else if (m_strVerschiebeNummer == string.Empty) Umlager.setBemerkung(m_strIArtNr + strQuellFilialeWareVerschiebungskennung, string.Format("VerschiebeNr {0}", m_strVerschiebeNummerOrg));
                            }

                            // Alternative-branch transfers go straight to the receiving branch and
                            // get a note naming the till and the sending branch.
                            string strAlternativeFiliale1WareVerschiebungskennung = null;
                            if (bVonFilResBestEingelagert && iAlternativeFilialeAnf1VerschiebeneMenge > 0)
                            {
                                if (!Umlager.erzeugeWarenverschiebung(m_strIArtNr, Convert.ToInt32(strKasseAF1), Convert.ToInt32(m_strAnFiliale), iAlternativeFilialeAnf1Verschieben, strArt, false, out strAlternativeFiliale1WareVerschiebungskennung, bZeitstempel, bKorrigiereBestand, dtTempDate))
                                    Array.Clear(iAlternativeFilialeAnf1Verschieben, 0, iIndexMax);
                                else Umlager.setBemerkung(m_strIArtNr + strAlternativeFiliale1WareVerschiebungskennung, string.Format("WV Kasse {0} von Filiale {1} (VerschiebeNr {2})", m_strKasse, m_strVonFiliale, m_strVerschiebeNummerOrg));
                            }

                            string strAlternativeFiliale2WareVerschiebungskennung = null;
                            if (bVonFilResBestEingelagert && iAlternativeFilialeAnf2VerschiebeneMenge > 0)
                            {
                                if (!Umlager.erzeugeWarenverschiebung(m_strIArtNr, Convert.ToInt32(strKasseAF2), Convert.ToInt32(m_strAnFiliale), iAlternativeFilialeAnf2Verschieben, strArt, false, out strAlternativeFiliale2WareVerschiebungskennung, bZeitstempel, bKorrigiereBestand, dtTempDate))
                                    Array.Clear(iAlternativeFilialeAnf2Verschieben, 0, iIndexMax);
                                else Umlager.setBemerkung(m_strIArtNr + strAlternativeFiliale2WareVerschiebungskennung, string.Format("WV Kasse {0} von Filiale {1} (VerschiebeNr {2})", m_strKasse, m_strVonFiliale, m_strVerschiebeNummerOrg));
                            }

                            int iTest;
                            if (bVonFilResBestEingelagert)
                            {
                                // Takes this row's amount from the three arrays at its size, in
                                // the same order as the allocation. The transfer used for each
                                // part is recorded, and a WV_TRANS entry is written when TRANS_ID
                                // is set.
                                iTest = m_iMenge;
                                if (iTest > 0 && iQuellFilialeVerschiebenAn[m_iGroesseInGG - 1] > 0)
                                {
                                    int iTemp = Math.Min(iQuellFilialeVerschiebenAn[m_iGroesseInGG - 1], iTest);
                                    if (iTemp > 0)
                                    {
                                        iTest -= iTemp;
                                        iQuellFilialeVerschiebenAn[m_iGroesseInGG - 1] -= iTemp;
                                        iQuellFilialeVerschobeneMenge -= iTemp;
                                        m_iMengeGebucht += iTemp;
                                        m_WVIMPKAS.Put("MENGE_GEBU", m_iMengeGebucht);

                                        // This row now carries the number of the transfer created
                                        // from the sending branch.
                                        m_strVerschiebeNummer = strQuellFilialeWareVerschiebungskennung;
                                        m_WVIMPKAS.Put("VERSCHI_NR", strQuellFilialeWareVerschiebungskennung);

                                        if (m_strTransaktionsID != string.Empty)
                                        {
                                            erzeugeEintragWVTRANS(m_strTransaktionsID, m_strIArtNr, m_strVerschiebeNummer, m_strDatum, m_strZeit);
                                        }
                                    }
                                }

                                if (iTest > 0 && iAlternativeFilialeAnf1Verschieben[m_iGroesseInGG - 1] > 0)
                                {
                                    int iTemp = Math.Min(iAlternativeFilialeAnf1Verschieben[m_iGroesseInGG - 1], iTest);
                                    if (iTemp > 0)
                                    {
                                        iTest -= iTemp;
                                        iAlternativeFilialeAnf1Verschieben[m_iGroesseInGG - 1] -= iTemp;
                                        iAlternativeFilialeAnf1VerschiebeneMenge -= iTemp;
                                        m_iMengeGebucht += iTemp;
                                        m_WVIMPKAS.Put("MENGE_GEBU", m_iMengeGebucht);

                                        m_strAlternativFiliale1 = strKasseAF1;
                                        m_WVIMPKAS.Put("ALT_FIL1", m_strAlternativFiliale1);
                                        m_iAlternativFiliale1Menge = iTemp;
                                        m_WVIMPKAS.Put("AF1_MENGE", m_iAlternativFiliale1Menge);
                                        m_strAlternativFiliale1VerschiebeNr = strAlternativeFiliale1WareVerschiebungskennung;
                                        m_WVIMPKAS.Put("AF1_VERSNR", m_strAlternativFiliale1VerschiebeNr);

                                        if (m_strTransaktionsID != string.Empty)
                                        {
                                            erzeugeEintragWVTRANS(m_strTransaktionsID, m_strIArtNr, m_strAlternativFiliale1VerschiebeNr, m_strDatum, m_strZeit);
                                        }
                                    }
                                }

                                if (iTest > 0 && iAlternativeFilialeAnf2Verschieben[m_iGroesseInGG - 1] > 0)
                                {
                                    int iTemp = Math.Min(iAlternativeFilialeAnf2Verschieben[m_iGroesseInGG - 1], iTest);
                                    if (iTemp > 0)
                                    {
                                        iTest -= iTemp;
                                        iAlternativeFilialeAnf2Verschieben[m_iGroesseInGG - 1] -= iTemp;
                                        iAlternativeFilialeAnf2VerschiebeneMenge -= iTemp;
                                        m_iMengeGebucht += iTemp;
                                        m_WVIMPKAS.Put("MENGE_GEBU", m_iMengeGebucht);

                                        m_strAlternativFiliale2 = strKasseAF2;
                                        m_WVIMPKAS.Put("ALT_FIL2", m_strAlternativFiliale2);
                                        m_iAlternativFiliale2Menge = iTemp;
                                        m_WVIMPKAS.Put("AF2_MENGE", m_iAlternativFiliale2Menge);
                                        m_strAlternativFiliale2VerschiebeNr = strAlternativeFiliale2WareVerschiebungskennung;
                                        m_WVIMPKAS.Put("AF2_VERSNR", m_strAlternativFiliale2VerschiebeNr);

                                        if (m_strTransaktionsID != string.Empty)
                                        {
                                            erzeugeEintragWVTRANS(m_strTransaktionsID, m_strIArtNr, m_strAlternativFiliale2VerschiebeNr, m_strDatum, m_strZeit);
                                        }
                                    }
                                }

                                // The row is booked as soon as anything was taken, and a remainder
                                // goes into a new row. Example: MENGE 5 with 2 not covered gives
                                // this row MENGE_GEBU 3 and a new row with MENGE 2.
                                if (iTest < m_WVIMPKAS.GetInt("MENGE"))
                                {                                        
                                    iFehler = Misc.BackOfficeFehlerCode.OK;
                                    m_iFehler = Convert.ToInt32((iFehler));
                                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                    m_bIstGebucht = true;
                                    m_WVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                                    m_WVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                                    m_WVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));
                                    if (bBuchungsanzahlHochsetzen)
                                    {
                                        m_iAnzahlBuchungen++;
                                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                    }
                                    m_WVIMPKAS.unlock();

                                    //es konnte nicht voll gebucht werden---> FehlerDatensatz
                                    if (iTest > 0)
                                    {
                                        // The row was just unlocked, but m_WVIMPKAS still points
                                        // at it, which is where erzeugeFehlerDS reads the columns
                                        // from.
                                        strTemp = string.Empty;
                                        erzeugeFehlerDS(ref strTemp, ref m_WVIMPKAS, m_iMenge - iTest, Misc.BackOfficeFehlerCode.KeinBestand);
                                    }
                                }
                                else
                                {
                                    iFehler = Misc.BackOfficeFehlerCode.KeinBestand;
                                    m_iFehler = Convert.ToInt32((iFehler));
                                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                    if (bBuchungsanzahlHochsetzen)
                                    {
                                        m_iAnzahlBuchungen++;
                                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                    }
                                    m_WVIMPKAS.unlock();
                                }
                            }
                            else
                            {
                                // Nothing could be sent from any branch, so the row stays unbooked
                                // with KeinBestand.
                                iFehler = Misc.BackOfficeFehlerCode.KeinBestand;
                                m_iFehler = Convert.ToInt32((iFehler));
                                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                m_bIstGebucht = false;
                                m_WVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                                if (bBuchungsanzahlHochsetzen)
                                {
                                    m_iAnzahlBuchungen++;
                                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                }
                                m_WVIMPKAS.unlock();
                            }

                            //Alle anderen Datensätze abarbeiten
                            dbWVIMPKAS.select("WVIMPKID");
                            // The other rows from listBuchIDs are booked in list order against
                            // what is left in the arrays. A row whose size slot is used up gets
                            // KeinBestand.
                            foreach (string strTmpID in listBuchIDs)
                            {
                                if (strTmpID != m_strID)
                                {
                                    if (dbWVIMPKAS.HISSeek(strTmpID) == TaldeVik.DBCode.__r4success)
                                    {
                                        if (bVonFilResBestEingelagert)
                                        {
                                            iGroesseIdx = dbWVIMPKAS.GetInt("GROESSE");
                                            iTest = dbWVIMPKAS.GetInt("MENGE");
                                            dbWVIMPKAS.HISLock();

                                            if (iTest > 0 && iQuellFilialeVerschiebenAn[iGroesseIdx - 1] > 0)
                                            {
                                                int iTemp = Math.Min(iQuellFilialeVerschiebenAn[iGroesseIdx - 1], iTest);
                                                if (iTemp > 0)
                                                {
                                                    iTest -= iTemp;
                                                    iQuellFilialeVerschiebenAn[iGroesseIdx - 1] -= iTemp;
                                                    iQuellFilialeVerschobeneMenge -= iTemp;
                                                    dbWVIMPKAS.AddWert("MENGE_GEBU", iTemp);
                                                    dbWVIMPKAS.Put("VERSCHI_NR", strQuellFilialeWareVerschiebungskennung);
                                                    if (dbWVIMPKAS.GetTrim("TRANS_ID") != string.Empty)
                                                    {
                                                        erzeugeEintragWVTRANS(dbWVIMPKAS.GetTrim("TRANS_ID"), dbWVIMPKAS.GetTrim("IARTNR"), strQuellFilialeWareVerschiebungskennung, dbWVIMPKAS.GetTrim("DATUM"), dbWVIMPKAS.GetTrim("ZEIT"));
                                                    }
                                                }
                                            }

                                            if (iTest > 0 && iAlternativeFilialeAnf1Verschieben[iGroesseIdx - 1] > 0)
                                            {
                                                int iTemp = Math.Min(iAlternativeFilialeAnf1Verschieben[iGroesseIdx - 1], iTest);
                                                if (iTemp > 0)
                                                {
                                                    iTest -= iTemp;
                                                    iAlternativeFilialeAnf1Verschieben[iGroesseIdx - 1] -= iTemp;
                                                    iAlternativeFilialeAnf1VerschiebeneMenge -= iTemp;
                                                    dbWVIMPKAS.AddWert("MENGE_GEBU", iTemp);
                                                    dbWVIMPKAS.Put("ALT_FIL1", strKasseAF1);
                                                    dbWVIMPKAS.Put("AF1_MENGE", iTemp);
                                                    dbWVIMPKAS.Put("AF1_VERSNR", strAlternativeFiliale1WareVerschiebungskennung);
                                                    if (dbWVIMPKAS.GetTrim("TRANS_ID") != string.Empty)
                                                    {
                                                        erzeugeEintragWVTRANS(dbWVIMPKAS.GetTrim("TRANS_ID"), dbWVIMPKAS.GetTrim("IARTNR"), strAlternativeFiliale1WareVerschiebungskennung, dbWVIMPKAS.GetTrim("DATUM"), dbWVIMPKAS.GetTrim("ZEIT"));
                                                    }
                                                }
                                            }

                                            if (iTest > 0 && iAlternativeFilialeAnf2Verschieben[iGroesseIdx - 1] > 0)
                                            {
                                                int iTemp = Math.Min(iAlternativeFilialeAnf2Verschieben[iGroesseIdx - 1], iTest);
                                                if (iTemp > 0)
                                                {
                                                    iTest -= iTemp;
                                                    iAlternativeFilialeAnf2Verschieben[iGroesseIdx - 1] -= iTemp;
                                                    iAlternativeFilialeAnf2VerschiebeneMenge -= iTemp;
                                                    dbWVIMPKAS.AddWert("MENGE_GEBU", iTemp);
                                                    dbWVIMPKAS.Put("ALT_FIL2", strKasseAF2);
                                                    dbWVIMPKAS.Put("AF2_MENGE", iTemp);
                                                    dbWVIMPKAS.Put("AF2_VERSNR", strAlternativeFiliale2WareVerschiebungskennung);
                                                    if (dbWVIMPKAS.GetTrim("TRANS_ID") != string.Empty)
                                                    {
                                                        erzeugeEintragWVTRANS(dbWVIMPKAS.GetTrim("TRANS_ID"), dbWVIMPKAS.GetTrim("IARTNR"), strAlternativeFiliale2WareVerschiebungskennung, dbWVIMPKAS.GetTrim("DATUM"), dbWVIMPKAS.GetTrim("ZEIT"));
                                                    }
                                                }
                                            }

                                            // Same rule as for this row: any part taken books the
                                            // row, and a remainder becomes a follow-up row.
                                            if (iTest < dbWVIMPKAS.GetInt("MENGE"))
                                            {
                                                dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                                dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32((Misc.BackOfficeFehlerCode.OK))));
                                                dbWVIMPKAS.Put("GEBUCHT", true);
                                                dbWVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                                                dbWVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));

                                                dbWVIMPKAS.unlock();

                                                //es konnte nicht voll gebucht werden---> FehlerDatensatz
                                                if (iTest > 0)
                                                {
                                                    strTemp = string.Empty;
                                                    erzeugeFehlerDS(ref strTemp, ref dbWVIMPKAS, dbWVIMPKAS.GetInt("MENGE") - iTest, Misc.BackOfficeFehlerCode.KeinBestand);
                                                }
                                            }
                                            else
                                            {
                                                dbWVIMPKAS.HISLock();
                                                dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                                dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32((Misc.BackOfficeFehlerCode.KeinBestand))));
                                                dbWVIMPKAS.Put("VERSCHI_NR", "");
                                                dbWVIMPKAS.unlock();
                                            }
                                        }
                                        else
                                        {
                                            dbWVIMPKAS.HISLock();
                                            dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                            dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32((Misc.BackOfficeFehlerCode.KeinBestand))));
                                            dbWVIMPKAS.unlock();
                                        }
                                    }
                                }
                            }

                            dbWVIMPKAS.close();
                            dbWVIMPKAS.Dispose();
                        }
                        break;
                    case s_strART_BestaetigungAusgang:
                        // BA needs an existing header for IArtNr plus VERSCHI_NR. Without one, the
                        // row gets VerschiebeNrFalsch.
                        if (m_WV_KOPF.HISSeek(m_strIArtNr + m_strVerschiebeNummer) == TaldeVik.DBCode.__r4success)
                        {
                            // Only ArtAnforder, ArtAutoAnf and ArtKassAnf headers qualify, and
                            // only while STATUS is StatOffen or StatTeilErl.
                            if (m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtAnforder ||
                                m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtAutoAnf ||
                                m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtKassAnf)
                            {
                                if (m_WV_KOPF.GetStr("STATUS") == MiroRo.Umlagern.AI_Umlager.StatOffen || m_WV_KOPF.GetStr("STATUS") == MiroRo.Umlagern.AI_Umlager.StatTeilErl)
                                {
                                    //in der Datei WVIMPKAS nach weiteren Datensätzen suchen, die nicht den angegebenen Auftrag betreffen - wie einzelbuchung auf gebucht
                                    TaldeVik.DBDatei dbWVIMPKAS = new TaldeVik.DBDatei("WVIMPKAS");
                                    // Gathers rows of the same till, date, time and ART through
                                    // the WVIMPKDZ index. Zero amounts are allowed here.
                                    dbWVIMPKAS.select("WVIMPKDZ");
                                    dbWVIMPKAS.HISSeek(m_strKasse + m_strDatum + m_strZeit + m_strArt);
                                    while (!dbWVIMPKAS.eof() && (dbWVIMPKAS.GetStr("KASSE") == m_strKasse && dbWVIMPKAS.GetStr("DATUM") == m_strDatum &&
                                        dbWVIMPKAS.GetStr("ZEIT") == m_strZeit && dbWVIMPKAS.GetStr("ART") == m_strArt))
                                    {
                                        if (dbWVIMPKAS.GetStr("IARTNR") == m_strIArtNr && dbWVIMPKAS.GetStr("VERSCHI_NR") == m_strVerschiebeNummer &&
                                            dbWVIMPKAS.GetStr("VERSNR_ORG") == m_strVerschiebeNummerOrg &&
                                            dbWVIMPKAS.GetStr("VONFILIALE") == m_strVonFiliale && dbWVIMPKAS.GetStr("ANFILIALE") == m_strAnFiliale && dbWVIMPKAS.GetInt("MENGE") >= 0)
                                        {
                                            if (listIDs == null || listIDs.Contains(dbWVIMPKAS.GetTrim("ID")))
                                            {
                                                if (!dbWVIMPKAS.GetBool("GEBUCHT"))
                                                {
                                                    iGroesseIdx = dbWVIMPKAS.GetInt("GROESSE");
                                                    if (iGroesseIdx >= m_Artikel.getGrVon() && iGroesseIdx <= m_Artikel.getGrBis())
                                                        listBuchIDs.Add(dbWVIMPKAS.GetStr("ID"));
                                                }
                                            }
                                        }
                                        dbWVIMPKAS.HISSkip();
                                    }

                                    // A missing position for this size is created before sending,
                                    // with the user fields set to 0.
                                    if (m_iMenge > 0 && m_WV_POS.HISSeek(m_strIArtNr + m_strVerschiebeNummer + String.Format("{0:D02}", m_iGroesseInGG)) != TaldeVik.DBCode.__r4success)
                                    {
                                        m_WV_POS.NeuAppend();
                                        m_WV_POS.HISLock();
                                        m_WV_POS.Put("IARTNR", m_strIArtNr);
                                        m_WV_POS.Put("VERSCHI_NR", m_strVerschiebeNummer);
                                        m_WV_POS.PutZero("GROESSE", m_iGroesseInGG);
                                        m_WV_POS.PutDatum("ERF_DAT", dtTempDate);
                                        m_WV_POS.Put("ERF_ZEIT", string.Format("{0:HHmm}", dtTempDate));
                                        m_WV_POS.PutZero("ERF_USER", 0);
                                        m_WV_POS.Put("LASTUSER", 0);
                                        m_WV_POS.SchreibeAZ();
                                        m_WV_POS.unlock();
                                    }

                                    // A zero amount counts as confirmed without calling
                                    // versendeAnforderungen. Otherwise the whole amount is sent in
                                    // one call, with KASSE plus NUMMER as the reference.
                                    if (m_iMenge == 0 || Umlager.versendeAnforderungen(m_strIArtNr, m_strVerschiebeNummer, m_iGroesseInGG, m_strKasse + m_strNummer, dtTempDate, m_iMenge))
                                    {
                                        m_iMengeGebucht = m_iMenge;
                                        m_WVIMPKAS.Put("MENGE_GEBU", m_iMengeGebucht);

                                        iFehler = Misc.BackOfficeFehlerCode.OK;
                                        m_iFehler = Convert.ToInt32((iFehler));
                                        m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                        m_bIstGebucht = true;
                                        m_WVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                                        m_WVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                                        m_WVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));
                                        if (bBuchungsanzahlHochsetzen)
                                        {
                                            m_iAnzahlBuchungen++;
                                            m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                        }
                                        m_WVIMPKAS.unlock();

                                        //alle anderen Datensätze buchen
                                        dbWVIMPKAS.select("WVIMPKID");
                                        // Each other gathered row is sent with its own size and
                                        // amount on the same transfer, creating its position when
                                        // needed.
                                        foreach (string strTmpID in listBuchIDs)
                                        {
                                            if (strTmpID != m_strID)
                                            {
                                                if (dbWVIMPKAS.HISSeek(strTmpID) == TaldeVik.DBCode.__r4success)
                                                {
                                                    iGroesseIdx = Convert.ToInt32(dbWVIMPKAS.GetStr("GROESSE"));
                                                    if ((dbWVIMPKAS.GetInt("MENGE") == 0 || m_WV_POS.HISSeek(m_strIArtNr + m_strVerschiebeNummer + String.Format("{0:D02}", iGroesseIdx)) != TaldeVik.DBCode.__r4success)
                                                        && dbWVIMPKAS.GetInt("MENGE") > 0)
                                                    {
                                                        m_WV_POS.NeuAppend();
                                                        m_WV_POS.HISLock();
                                                        m_WV_POS.Put("IARTNR", m_strIArtNr);
                                                        m_WV_POS.Put("VERSCHI_NR", m_strVerschiebeNummer);
                                                        m_WV_POS.PutZero("GROESSE", dbWVIMPKAS.GetStr("GROESSE"));
                                                        m_WV_POS.PutDatum("ERF_DAT", dtTempDate);
                                                        m_WV_POS.Put("ERF_ZEIT", string.Format("{0:HHmm}", dtTempDate));
                                                        m_WV_POS.Put("ERF_USER", 0);
                                                        m_WV_POS.Put("LASTUSER", 0);
                                                        m_WV_POS.SchreibeAZ();
                                                        m_WV_POS.unlock();
                                                    }

                                                    if (dbWVIMPKAS.GetInt("MENGE") == 0 || Umlager.versendeAnforderungen(m_strIArtNr, m_strVerschiebeNummer, iGroesseIdx, m_strKasse + m_strNummer, dtTempDate, dbWVIMPKAS.GetInt("MENGE")))
                                                    {
                                                        dbWVIMPKAS.HISLock();
                                                        // Other entries receive their own quantity as booked
                                                        // and the current entry's booked flag.
                                                        dbWVIMPKAS.Put("MENGE_GEBU", dbWVIMPKAS.GetInt("MENGE"));
                                                        iFehler = Misc.BackOfficeFehlerCode.OK;
                                                        dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                                        dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32((iFehler))));
                                                        dbWVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                                                        dbWVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                                                        dbWVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));
                                                        dbWVIMPKAS.unlock();
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // versendeAnforderungen failed for this row, so
                                        // FehlerBeiBuchung is stored and the other rows are not
                                        // touched.
                                        iFehler = Misc.BackOfficeFehlerCode.FehlerBeiBuchung;
                                        m_iFehler = Convert.ToInt32((iFehler));
                                        m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                        if (bBuchungsanzahlHochsetzen)
                                        {
                                            m_iAnzahlBuchungen++;
                                            m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                        }
                                        m_WVIMPKAS.unlock();
                                    }
                                }
                                else
                                {
                                    // Header found but not open or partly done.
                                    iFehler = Misc.BackOfficeFehlerCode.VerschiebeStatusFalsch;
                                    if (bBuchungsanzahlHochsetzen)
                                    {
                                        m_iAnzahlBuchungen++;
                                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                    }
                                    m_iFehler = Convert.ToInt32((iFehler));
                                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                    m_WVIMPKAS.unlock();
                                }
                            }
                            else
                            {
                                // Header found but of a kind that cannot be confirmed as sent.
                                iFehler = Misc.BackOfficeFehlerCode.VerschiebeArtFalsch;
                                m_iFehler = Convert.ToInt32((iFehler));
                                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                if (bBuchungsanzahlHochsetzen)
                                {
                                    m_iAnzahlBuchungen++;
                                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                }
                                m_WVIMPKAS.unlock();
                            }
                        }
                        else
                        {
                            iFehler = Misc.BackOfficeFehlerCode.VerschiebeNrFalsch;
                            m_iFehler = Convert.ToInt32((iFehler));
                            m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                            if (bBuchungsanzahlHochsetzen)
                            {
                                m_iAnzahlBuchungen++;
                                m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                            }
                            m_WVIMPKAS.unlock();
                        }
                        break;
                    case s_strART_BestaetigungEingang:
                        // BE accepts headers of all six transfer kinds, again only while STATUS is
                        // StatOffen or StatTeilErl.
                        if (m_WV_KOPF.HISSeek(m_strIArtNr + m_strVerschiebeNummer) == TaldeVik.DBCode.__r4success)
                        {
                            if (m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtAnforder ||
                                m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtAutoAnf ||
                                m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtKassAnf ||
                                m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtUmlager ||
                                m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtAutoUml ||
                                m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtKassUml)
                            {
                                if (m_WV_KOPF.GetStr("STATUS") == MiroRo.Umlagern.AI_Umlager.StatOffen || m_WV_KOPF.GetStr("STATUS") == MiroRo.Umlagern.AI_Umlager.StatTeilErl)
                                {
                                    // A position counts as open when it is missing or its ERLEDIGT
                                    // date has fewer than eight characters.
                                    if (m_WV_POS.HISSeek(m_strIArtNr + m_strVerschiebeNummer + String.Format("{0:D02}", m_iGroesseInGG)) != TaldeVik.DBCode.__r4success || m_WV_POS.GetDatum2("ERLEDIGT").Trim().Length < 8)
                                    {
                                        // Verschi sums MENGE_IST of open positions per size. Fil1
                                        // and Fil2 are the stock of the sending and the receiving
                                        // branch, drawn down as rows are allocated.
                                        int[] Verschi = new int[iIndexMax];     //bereits gebuchte Ist-Mengen der Positionen
                                        int[] Fil1 = m_Artikel.getBestAll(m_strVonFiliale);
                                        int[] Fil2 = m_Artikel.getBestAll(m_strAnFiliale);
                                        // For the three request kinds, the whole amount is new.
                                        // For the others, only the difference to what was already
                                        // received is.
                                        bool bIstAnforderungsbestaetigung = m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtAnforder ||
                                            m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtAutoAnf ||
                                            m_WV_KOPF.GetStr("ART") == MiroRo.Umlagern.AI_Umlager.ArtKassAnf;
                                        List<int> listVerschiebengstOffen = new List<int>();
                                        List<int> listBuchengsNull = new List<int>();

                                        //Bestätigungsaufträge suchen, die den angegebenen Auftrag betreffen
                                        TaldeVik.DBDatei dbWVIMPKAS = new TaldeVik.DBDatei("WVIMPKAS");
                                        // Gathers rows through the WVIMPKVN index on ART, KASSE,
                                        // IArtNr and transfer number.
                                        dbWVIMPKAS.select("WVIMPKVN");
                                        dbWVIMPKAS.HISSeek(m_strArt + m_strKasse + m_strIArtNr + m_strVerschiebeNummer);
                                        while (!dbWVIMPKAS.eof() && (dbWVIMPKAS.GetStr("ART") == m_strArt && dbWVIMPKAS.GetStr("KASSE") == m_strKasse &&
                                            dbWVIMPKAS.GetStr("IARTNR") == m_strIArtNr && dbWVIMPKAS.GetTrim("VERSCHI_NR") == m_strVerschiebeNummer))
                                        {
                                            if (dbWVIMPKAS.GetStr("VERSNR_ORG") == m_strVerschiebeNummerOrg && dbWVIMPKAS.GetStr("VONFILIALE") == m_strVonFiliale && dbWVIMPKAS.GetStr("ANFILIALE") == m_strAnFiliale &&
                                            dbWVIMPKAS.GetStr("DATUM") == m_strDatum && dbWVIMPKAS.GetInt("MENGE") >= 0)
                                            {
                                                if (listIDs == null || listIDs.Contains(dbWVIMPKAS.GetTrim("ID")))
                                                {
                                                    if (!dbWVIMPKAS.GetBool("GEBUCHT"))
                                                    {
                                                        iGroesseIdx = dbWVIMPKAS.GetInt("GROESSE");
                                                        if (iGroesseIdx >= m_Artikel.getGrVon() && iGroesseIdx <= m_Artikel.getGrBis())
                                                        {
                                                            bool bAddListe = false;
                                                            int iMengeIst = 0;
                                                            // A row for a size without a position is noted so
                                                            // the position is created later. A row with an open
                                                            // position adds its MENGE_IST to Verschi. A row
                                                            // whose position is done is skipped.
                                                            if (m_WV_POS.HISSeek(m_strIArtNr + m_strVerschiebeNummer + String.Format("{0:D02}", iGroesseIdx)) != TaldeVik.DBCode.__r4success)
                                                            {
                                                                bAddListe = true;
                                                                if (!listVerschiebengstOffen.Contains(iGroesseIdx)) listVerschiebengstOffen.Add(iGroesseIdx);
                                                            }
                                                            else if (m_WV_POS.GetDatum2("ERLEDIGT").Trim().Length < 8)
                                                            {
                                                                bAddListe = true;
                                                                iMengeIst = m_WV_POS.GetInt("MENGE_IST");
                                                                Verschi[iGroesseIdx - 1] += iMengeIst;
                                                            }

                                                            if (bAddListe)
                                                            {
                                                                listBuchIDs.Add(dbWVIMPKAS.GetStr("ID"));
                                                                iGeschMengeInVonFilAuf = dbWVIMPKAS.GetInt("MENGE");

                                                                if (iGeschMengeInVonFilAuf == 0 && !listBuchengsNull.Contains(iGroesseIdx)) listBuchengsNull.Add(iGroesseIdx);

                                                                rg[iGroesseIdx - 1] += iGeschMengeInVonFilAuf;
                                                                // Example for the non-request kinds: MENGE 3 with
                                                                // MENGE_IST 5 gives -2, meaning less arrived than
                                                                // was already booked.
                                                                if (bIstAnforderungsbestaetigung)
                                                                    iMengeInVonFilAuf = iGeschMengeInVonFilAuf;
                                                                else
                                                                    iMengeInVonFilAuf = iGeschMengeInVonFilAuf - iMengeIst;
                                                                rgOhneBestand[iGroesseIdx - 1] += iMengeInVonFilAuf;


                                                                iGeschMengeInVonFilAuf = 0;
                                                                // A positive difference is covered from the sending
                                                                // branch's stock, a negative one from the receiving
                                                                // branch's stock. Continuing the example: receiving
                                                                // stock 1 covers -1, which leaves -1 in
                                                                // rgOhneBestand.
                                                                if (iMengeInVonFilAuf < 0)
                                                                {
                                                                    if (Fil2[iGroesseIdx - 1] > 0)
                                                                    {
                                                                        iGeschMengeInVonFilAuf = -1 * Math.Min(Math.Abs(iMengeInVonFilAuf), Fil2[iGroesseIdx - 1]);
                                                                    }
                                                                }
                                                                else if (iMengeInVonFilAuf > 0 && Fil1[iGroesseIdx - 1] > 0)
                                                                {
                                                                    iGeschMengeInVonFilAuf = Math.Min(iMengeInVonFilAuf, Fil1[iGroesseIdx - 1]);
                                                                }
                                                                iMengeInVonFilAuf -= iGeschMengeInVonFilAuf;
                                                                iQuellFilialeVerschiebenAn[iGroesseIdx - 1] += iGeschMengeInVonFilAuf;
                                                                rgOhneBestand[iGroesseIdx - 1] -= iGeschMengeInVonFilAuf;
                                                                if (iGeschMengeInVonFilAuf > 0) Fil1[iGroesseIdx - 1] -= iGeschMengeInVonFilAuf;
                                                                else if (iGeschMengeInVonFilAuf < 0) Fil2[iGroesseIdx - 1] -= Math.Abs(iGeschMengeInVonFilAuf);
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                            dbWVIMPKAS.HISSkip();
                                        }

                                        //Geschäftsbestand berichtigen, wenn nicht vorhanden
                                        bool bMengeInVonFilAuf = false;
                                        for (int i = 0; i < iIndexMax; i++)
                                        {
                                            if (rgOhneBestand[i] != 0) { bMengeInVonFilAuf = true; break; }
                                        }
                                        // Uncovered differences are booked anyway only when
                                        // negative stock is off and the switch for this transfer
                                        // kind is set. Positive gaps raise the sending branch's
                                        // stock and negative ones the receiving branch's, and the
                                        // corrected amount joins iQuellFilialeVerschiebenAn.
                                        if (bMengeInVonFilAuf && !m_Einstellungen.getMinusBestand())
                                        {
                                            if ((bIstAnforderungsbestaetigung && bBestaetigungAnnahmeAnforderungOhneBestandBuchen) || (!bIstAnforderungsbestaetigung && bBestaetigungAnnahmeUmlagerungOhneBestandBuchen))
                                            {
                                                iGeschMengeInVonFilAuf = 0;
                                                int[] BestKorr = new int[iIndexMax];
                                                for (int i = 0; i < iIndexMax; i++)
                                                {
                                                    if (rgOhneBestand[i] > 0)
                                                    {
                                                        BestKorr[i] = rgOhneBestand[i];
                                                        iGeschMengeInVonFilAuf += rgOhneBestand[i];
                                                    }
                                                }

                                                //Bestand in der Von-Filiale erhöhen
                                                if (iGeschMengeInVonFilAuf > 0 && m_Artikel.korrigiereBestandDiff(m_strVonFiliale, BestKorr, string.Format("WV Kasse {0} an Fil {1} (VerschiebeNr {2})", m_strKasse, m_strAnFiliale, m_strVerschiebeNummerOrg), "", MiroRo.Artikel.AI_Artikel.BKorrArtXChangeWV, false, false, dtTempDate))
                                                {
                                                    for (int i = 0; i < iIndexMax; i++)
                                                    {
                                                        if (BestKorr[i] > 0)
                                                        {
                                                            iQuellFilialeVerschiebenAn[i] += rgOhneBestand[i];
                                                            rgOhneBestand[i] = 0;
                                                        }
                                                    }
                                                }

                                                // BestKorr is reused for the negative side, so it is
                                                // cleared first.
                                                iGeschMengeInVonFilAuf = 0;
                                                for (int i = 0; i < iIndexMax; i++)
                                                {
                                                    BestKorr[i] = 0;
                                                }
                                                for (int i = 0; i < iIndexMax; i++)
                                                {
                                                    if (rgOhneBestand[i] < 0)
                                                    {
                                                        BestKorr[i] = -1 * rgOhneBestand[i];
                                                        iGeschMengeInVonFilAuf += -1 * rgOhneBestand[i];
                                                    }
                                                }

                                                //Bestand in der An-Filiale erhöhen
                                                if (iGeschMengeInVonFilAuf > 0 && m_Artikel.korrigiereBestandDiff(m_strAnFiliale, BestKorr, string.Format("WV Kasse {0} an Fil {1} (VerschiebeNr {2})", m_strKasse, m_strAnFiliale, m_strVerschiebeNummerOrg), "", MiroRo.Artikel.AI_Artikel.BKorrArtXChangeWV, false, false, dtTempDate))
                                                {
                                                    for (int i = 0; i < iIndexMax; i++)
                                                    {
                                                        if (BestKorr[i] > 0)
                                                        {
                                                            iQuellFilialeVerschiebenAn[i] += rgOhneBestand[i];
                                                            rgOhneBestand[i] = 0;
                                                        }
                                                    }
                                                }
                                            }
                                        }

                                        // Builds the per-size list for VerbuchBestaet. Request
                                        // kinds list sizes with a positive amount or a zero row.
                                        // Other kinds list sizes with any change or a positive
                                        // row, giving the amount already received plus the change.
                                        List<MiroRo.Umlagern.AI_Umlager.SWVIndexMengeNet> listVonFilResBestUmlageruen = new List<MiroRo.Umlagern.AI_Umlager.SWVIndexMengeNet>();
                                        for (int i = 0; i < iIndexMax; i++)
                                        {
                                            if (bIstAnforderungsbestaetigung)
                                            {
                                                if (iQuellFilialeVerschiebenAn[i] > 0 || listBuchengsNull.Contains(i + 1))
                                                    listVonFilResBestUmlageruen.Add(new MiroRo.Umlagern.AI_Umlager.SWVIndexMengeNet(i + 1, iQuellFilialeVerschiebenAn[i]));
                                            }
                                            else
                                            {
                                                if (iQuellFilialeVerschiebenAn[i] != 0 || rg[i] > 0)
                                                    listVonFilResBestUmlageruen.Add(new MiroRo.Umlagern.AI_Umlager.SWVIndexMengeNet(i + 1, Verschi[i] + iQuellFilialeVerschiebenAn[i]));
                                            }

                                            // Creates the positions noted earlier, unless one
                                            // appeared in the meantime.
                                            if (listVerschiebengstOffen.Contains(i + 1) && m_WV_POS.HISSeek(m_strIArtNr + m_strVerschiebeNummer + String.Format("{0:D02}", i + 1)) != TaldeVik.DBCode.__r4success)
                                            {
                                                m_WV_POS.NeuAppend();
                                                m_WV_POS.HISLock();
                                                m_WV_POS.Put("IARTNR", m_strIArtNr);
                                                m_WV_POS.Put("VERSCHI_NR", m_strVerschiebeNummer);
                                                m_WV_POS.PutZero("GROESSE", i + 1);
                                                m_WV_POS.PutDatum("ERF_DAT", dtTempDate);
                                                m_WV_POS.Put("ERF_ZEIT", string.Format("{0:HHmm}", dtTempDate));
                                                m_WV_POS.PutZero("ERF_USER", 0);
                                                m_WV_POS.PutZero("LASTUSER", 0);
                                                m_WV_POS.SchreibeAZ();
                                                m_WV_POS.unlock();
                                            }
                                        }

                                        bool bVonFilResBestAngeschlagen = false;

                                        string strQuellFilialeWareVerschiebungskennung = m_strVerschiebeNummer;
                                        if (listVonFilResBestUmlageruen.Count > 0)
                                        {
                                            MiroRo.Umlagern.AI_Umlager.SWVFilDataNet dVonFilResBestUmlageruen = new MiroRo.Umlagern.AI_Umlager.SWVFilDataNet();
                                            // Mode is 1 when more than one size is listed, and 2
                                            // for a single size.
                                            dVonFilResBestUmlageruen.m_iMode = listVonFilResBestUmlageruen.Count > 1 ? 1 : 2;
                                            dVonFilResBestUmlageruen.m_strIartNr = m_strIArtNr;
                                            dVonFilResBestUmlageruen.m_strVerschi_Nr = m_strVerschiebeNummer;
                                            dVonFilResBestUmlageruen.m_strArt = m_WV_KOPF.GetStr("ART");
                                            dVonFilResBestUmlageruen.m_strVonFil = m_strVonFiliale;
                                            dVonFilResBestUmlageruen.m_strAnFil = m_strAnFiliale;
                                            dVonFilResBestUmlageruen.m_strStatus = "";
                                            dVonFilResBestUmlageruen.m_strLastUser = "";
                                            dVonFilResBestUmlageruen.m_listVIndexMengeNet = listVonFilResBestUmlageruen;
                                            // Only a return value of 1 counts as confirmed.
                                            bVonFilResBestAngeschlagen = (Umlager.VerbuchBestaet(dVonFilResBestUmlageruen, false) == 1);
                                        }

                                        int iTest;
                                        if (bVonFilResBestAngeschlagen)
                                        {
                                            iTest = m_iMenge;
                                            if (iTest > 0)
                                            {
                                                // This row takes its share: request kinds from
                                                // iQuellFilialeVerschiebenAn, the other kinds from
                                                // rg minus rgOhneBestand, the part that found stock.
                                                if (iQuellFilialeVerschiebenAn[m_iGroesseInGG - 1] > 0 || (!bIstAnforderungsbestaetigung && rgOhneBestand[m_iGroesseInGG - 1] < rg[m_iGroesseInGG - 1]))
                                                {
                                                    if (bIstAnforderungsbestaetigung)
                                                        iUmlGr = Math.Min(iQuellFilialeVerschiebenAn[m_iGroesseInGG - 1], iTest);
                                                    else
                                                        iUmlGr = Math.Min(rg[m_iGroesseInGG - 1] - rgOhneBestand[m_iGroesseInGG - 1], iTest);

                                                    if (iUmlGr > 0)
                                                    {
                                                        iTest -= iUmlGr;
                                                        if (bIstAnforderungsbestaetigung)
                                                            iQuellFilialeVerschiebenAn[m_iGroesseInGG - 1] -= iUmlGr;
                                                        else
                                                            rg[m_iGroesseInGG - 1] -= iUmlGr;

                                                        m_iMengeGebucht += iUmlGr;
                                                        m_WVIMPKAS.Put("MENGE_GEBU", m_iMengeGebucht);

                                                        m_strVerschiebeNummer = strQuellFilialeWareVerschiebungskennung;
                                                        m_WVIMPKAS.Put("VERSCHI_NR", strQuellFilialeWareVerschiebungskennung);

                                                        if (m_strTransaktionsID != string.Empty)
                                                        {
                                                            erzeugeEintragWVTRANS(m_strTransaktionsID, m_strIArtNr, m_strVerschiebeNummer, m_strDatum, m_strZeit);
                                                        }
                                                    }
                                                }
                                            }
                                            // A zero row is booked as soon as the confirmation
                                            // went through. Otherwise the rules for AU and EI
                                            // apply, including the follow-up row for a remainder.
                                            if (iTest < m_WVIMPKAS.GetInt("MENGE") || m_WVIMPKAS.GetInt("MENGE") == 0)
                                            {
                                                iFehler = Misc.BackOfficeFehlerCode.OK;
                                                m_iFehler = Convert.ToInt32((iFehler));
                                                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                                m_bIstGebucht = true;
                                                m_WVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                                                m_WVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                                                m_WVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));
                                                if (bBuchungsanzahlHochsetzen)
                                                {
                                                    m_iAnzahlBuchungen++;
                                                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                                }
                                                m_WVIMPKAS.unlock();

                                                //es konnte nicht voll gebucht werden---> FehlerDatensatz
                                                if (iTest > 0)
                                                {
                                                    strTemp = string.Empty;
                                                    erzeugeFehlerDS(ref strTemp, ref m_WVIMPKAS, m_iMenge - iTest, Misc.BackOfficeFehlerCode.KeinBestand);
                                                }
                                            }
                                            else
                                            {
                                                iFehler = Misc.BackOfficeFehlerCode.KeinBestand;
                                                m_iFehler = Convert.ToInt32((iFehler));
                                                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                                if (bBuchungsanzahlHochsetzen)
                                                {
                                                    m_iAnzahlBuchungen++;
                                                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                                }
                                                m_WVIMPKAS.unlock();
                                            }
                                        }
                                        else
                                        {
                                            iFehler = Misc.BackOfficeFehlerCode.KeinBestand;
                                            m_iFehler = Convert.ToInt32((iFehler));
                                            m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                            m_bIstGebucht = false;
                                            m_WVIMPKAS.Put("GEBUCHT", m_bIstGebucht);
                                            if (bBuchungsanzahlHochsetzen)
                                            {
                                                m_iAnzahlBuchungen++;
                                                m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                            }
                                            m_WVIMPKAS.unlock();
                                        }

                                        //Alle anderen Datensätze abarbeiten
                                        dbWVIMPKAS.select("WVIMPKID");
                                        // The other rows take their share in list order, with the
                                        // same rules as this row.
                                        foreach (string strTmpID in listBuchIDs)
                                        {
                                            if (strTmpID != m_strID)
                                            {
                                                if (dbWVIMPKAS.HISSeek(strTmpID) == TaldeVik.DBCode.__r4success)
                                                {
                                                    if (bVonFilResBestAngeschlagen)
                                                    {
                                                        iGroesseIdx = dbWVIMPKAS.GetInt("GROESSE");
                                                        iTest = dbWVIMPKAS.GetInt("MENGE");
                                                        dbWVIMPKAS.HISLock();

                                                        if ((iTest > 0 && iQuellFilialeVerschiebenAn[iGroesseIdx - 1] > 0) || (!bIstAnforderungsbestaetigung && rgOhneBestand[iGroesseIdx - 1] < rg[iGroesseIdx - 1]))
                                                        {
                                                            if (bIstAnforderungsbestaetigung)
                                                                iUmlGr = Math.Min(iQuellFilialeVerschiebenAn[iGroesseIdx - 1], iTest);
                                                            else
                                                                iUmlGr = Math.Min(rg[iGroesseIdx - 1] - rgOhneBestand[iGroesseIdx - 1], iTest);

                                                            if (iUmlGr > 0)
                                                            {
                                                                iTest -= iUmlGr;
                                                                if (bIstAnforderungsbestaetigung)
                                                                    iQuellFilialeVerschiebenAn[iGroesseIdx - 1] -= iUmlGr;
                                                                else
                                                                    rg[iGroesseIdx - 1] -= iUmlGr;

                                                                dbWVIMPKAS.AddWert("MENGE_GEBU", iUmlGr);
                                                                dbWVIMPKAS.Put("VERSCHI_NR", strQuellFilialeWareVerschiebungskennung);

                                                                if (dbWVIMPKAS.GetTrim("TRANS_ID") != string.Empty)
                                                                {
                                                                    erzeugeEintragWVTRANS(dbWVIMPKAS.GetTrim("TRANS_ID"), dbWVIMPKAS.GetTrim("IARTNR"), strQuellFilialeWareVerschiebungskennung, dbWVIMPKAS.GetTrim("DATUM"), dbWVIMPKAS.GetTrim("ZEIT"));
                                                                }
                                                            }
                                                        }

                                                        if (iTest < dbWVIMPKAS.GetInt("MENGE") || dbWVIMPKAS.GetInt("MENGE") == 0)
                                                        {
                                                            dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                                            dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32((Misc.BackOfficeFehlerCode.OK))));
                                                            dbWVIMPKAS.Put("GEBUCHT", true);
                                                            dbWVIMPKAS.Put("BUCHDAT", (DateTime.Now).ToString("yyyyMMdd"));
                                                            dbWVIMPKAS.Put("BUCHZEIT", (DateTime.Now).ToString("HHmmss"));

                                                            dbWVIMPKAS.unlock();

                                                            //es konnte nicht voll gebucht werden---> FehlerDatensatz
                                                            if (iTest > 0)
                                                            {
                                                                strTemp = string.Empty;
                                                                erzeugeFehlerDS(ref strTemp, ref dbWVIMPKAS, dbWVIMPKAS.GetInt("MENGE") - iTest, Misc.BackOfficeFehlerCode.KeinBestand);
                                                            }
                                                        }
                                                        else
                                                        {
                                                            dbWVIMPKAS.HISLock();
                                                            dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                                            dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32((Misc.BackOfficeFehlerCode.KeinBestand))));
                                                            dbWVIMPKAS.unlock();
                                                        }
                                                    }
                                                    else
                                                    {
                                                        dbWVIMPKAS.HISLock();
                                                        dbWVIMPKAS.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
                                                        dbWVIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32((Misc.BackOfficeFehlerCode.KeinBestand))));
                                                        dbWVIMPKAS.unlock();
                                                    }
                                                }
                                            }
                                        }

                                        dbWVIMPKAS.close();
                                        dbWVIMPKAS.Dispose();
                                    }
                                    else
                                    {
                                        iFehler = Misc.BackOfficeFehlerCode.VerschiebePositionErledigt;
                                        m_iFehler = Convert.ToInt32((iFehler));
                                        m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                        if (bBuchungsanzahlHochsetzen)
                                        {
                                            m_iAnzahlBuchungen++;
                                            m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                        }
                                        m_WVIMPKAS.unlock();
                                    }
                                }
                                else
                                {
                                    iFehler = Misc.BackOfficeFehlerCode.VerschiebeStatusFalsch;
                                    m_iFehler = Convert.ToInt32((iFehler));
                                    m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                    if (bBuchungsanzahlHochsetzen)
                                    {
                                        m_iAnzahlBuchungen++;
                                        m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                    }
                                    m_WVIMPKAS.unlock();
                                }
                            }
                            else
                            {
                                iFehler = Misc.BackOfficeFehlerCode.VerschiebeArtFalsch;
                                m_iFehler = Convert.ToInt32((iFehler));
                                m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                                if (bBuchungsanzahlHochsetzen)
                                {
                                    m_iAnzahlBuchungen++;
                                    m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                                }
                                m_WVIMPKAS.unlock();
                            }
                        }
                        else
                        {
                            iFehler = Misc.BackOfficeFehlerCode.VerschiebeNrFalsch;
                            m_iFehler = Convert.ToInt32((iFehler));
                            m_WVIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
                            if (bBuchungsanzahlHochsetzen)
                            {
                                m_iAnzahlBuchungen++;
                                m_WVIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
                            }
                            m_WVIMPKAS.unlock();
                        }

                        break;
                    // Any other ART leaves iFehler at OK.
                    default:
                        break;
                }
                // Returns the code of this row only. The results of the other rows are written to
                // those rows but not reported here.
                return iFehler;
            }
        }

        /// <summary>
        /// Ein Eintrag in WV_TRANS schreiben, falls noch kein solcher vorhanden ist
        /// </summary>
        /// <param name="strTransaktionsID">Die Transaktionsnummer</param>
        /// <param name="strIArtNr">Der IArtNr</param>
        /// <param name="strVerschiebeNr">Die Verschiebe-Nummer</param>
        /// <param name="strDatum">Das Datum</param>
        /// <param name="strZeit">Die Zeit</param>
        private void erzeugeEintragWVTRANS(string strTransaktionsID, string strIArtNr, string strVerschiebeNr, string strDatum, string strZeit)
        {
            // Opens WV_TRANS on first use and keeps the handle. The key is transaction ID plus
            // IArtNr plus transfer number.
            if (m_WV_TRANS == null) m_WV_TRANS = new TaldeVik.DBDatei("WV_TRANS");
            if (m_WV_TRANS.isValid()) m_WV_TRANS.select("WV_TRANS");

            // Blank parts or an existing entry mean nothing is written, so booking the same part
            // again adds no second entry.
            if (strTransaktionsID.Trim() != string.Empty && strIArtNr.Trim() != string.Empty && strVerschiebeNr.Trim() != string.Empty &&
                m_WV_TRANS.HISSeek(strTransaktionsID + strIArtNr + strVerschiebeNr) != TaldeVik.DBCode.__r4success)
            {
                m_WV_TRANS.NeuAppend();
                m_WV_TRANS.HISLock();
                m_WV_TRANS.Put("ID", strTransaktionsID);
                m_WV_TRANS.Put("IARTNR", strIArtNr);
                m_WV_TRANS.Put("VERSCHI_NR", strVerschiebeNr);
                m_WV_TRANS.Put("ERFDAT", strDatum);
                m_WV_TRANS.Put("ERFZEIT", strZeit);
                m_WV_TRANS.unlock();
            }
        }

        /// <summary>
        /// Prüft, ob das Buchungsdatum im ungültigen Bereich liegt (abgeschlossene Monate)
        /// </summary>
        /// <param name="dtBuchungsdatum">Das Buchungsdatum</param>
        /// <param name="bAltesJahrBuchen">ob die Buchung im alten Geschäftsjahr gebucht werden muss</param>
        /// <returns></returns>
        private bool MonatsabschlussFehler(DateTime dtBuchungsdatum, bool bAltesJahrBuchen = false)
        {
            // Passes the closing month and year and the fiscal-year settings to
            // Misc.MonatsabschlussFehler and returns its result.
            string Fehlertext = "";
            return Misc.MonatsabschlussFehler(dtBuchungsdatum, m_Einstellungen.getAbschlussMonat(), m_Einstellungen.getAbschlussJahr(), m_BackofficeToolSettings.MonatGeschaeftsjahresbeginn, m_BackofficeToolSettings.GeschaeftsjahrPlusEins, ref Fehlertext, bAltesJahrBuchen);
        }

        /// <summary>
        /// Gibt den Fehlercode als lesbaren Text wieder
        /// </summary>
        /// <param name="strLanguage">Sprache</param>
        /// <returns>Ergebnis</returns>
        public string FehlerCodeToString(string strLanguage)
        {
            // Uses the cached code unless it is 0, in which case getFehlerNr reads the table.
            return FehlerCodeToString(false, strLanguage);
        }
        /// <summary>
        /// Gibt den Fehlercode als lesbaren Text wieder
        /// </summary>
        /// <param name="strLanguage">Sprache</param>
        /// <param name="bRefresh">Aktualisieren aus der Datenbank</param>
        /// <returns>Ergebnis</returns>
        public string FehlerCodeToString(bool bRefresh, string strLanguage)
        {
            // With bRefresh, FEHLER is read again through getFehlerNr before it is turned into
            // text.
            Misc.BackOfficeFehlerCode Fehler = getFehlerCode(bRefresh);

            return FehlerCodeToString(Fehler, strLanguage);
        }
        /// <summary>
        /// Gibt einen Fehlercode als lesbaren Text wieder
        /// </summary>
        /// <param name="Fehler">der Fehlercode</param>
        /// <param name="strLanguage">Sprache</param>
        /// <returns>Ergebnis</returns>
        public string FehlerCodeToString(Misc.BackOfficeFehlerCode Fehler, string strLanguage)
        {
            // Each code maps to its own text from DBCode.DBGetText in group 117, 2. Some texts
            // take the size, article, branch, attempt count or date of this row as a parameter.
            switch (Fehler)
            {
                case Misc.BackOfficeFehlerCode.UNDEFINIERT:
                    return TaldeVik.DBCode.DBGetText(117, 2, 54, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.OK:
                    return TaldeVik.DBCode.DBGetText(117, 2, 53, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.GroesseFalsch:
                    return TaldeVik.DBCode.DBGetText(117, 2, 44, string.Format("{0} / {1}", m_iGroesseInGG, m_strGroessentext), "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.ArtikelFalsch:
                    return TaldeVik.DBCode.DBGetText(117, 2, 45, string.Format("{0} / {1}", m_strIArtNr, m_strArtikelNr), "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.KeinBestand:
                    return TaldeVik.DBCode.DBGetText(117, 2, 46, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungsgrenzeUeberschritten:
                    return TaldeVik.DBCode.DBGetText(117, 2, 49, m_iAnzahlBuchungen, "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.DatensatzGesperrt:
                    return TaldeVik.DBCode.DBGetText(117, 2, 50, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.FilialeFalsch:
                    return TaldeVik.DBCode.DBGetText(117, 2, 72, m_strVonFiliale, "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig:
                    // The date is shown as dd.MM.yyyy. For example, "20240315" is shown as
                    // "15.03.2024". A value shorter than 8 characters is shown as it is.
                    return TaldeVik.DBCode.DBGetText(117, 2, 7, ((m_strDatum != null) && (m_strDatum.Length >= 8)) ? string.Format("{0}.{1}.{2}", m_strDatum.Substring(6, 2), m_strDatum.Substring(4, 2), m_strDatum.Substring(0, 4)) : (m_strDatum ?? ""), "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.FehlerBeiBuchung:
                    return TaldeVik.DBCode.DBGetText(117, 2, 52, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.MengeUngueltig:
                    return TaldeVik.DBCode.DBGetText(117, 2, 71, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.AnFilialeFalsch:
                    return TaldeVik.DBCode.DBGetText(117, 2, 73, m_strAnFiliale, "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.KeinMandantenpreis:
                    return TaldeVik.DBCode.DBGetText(117, 2, 75, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.WVEingangOhneAusgang:
                    return TaldeVik.DBCode.DBGetText(117, 2, 78, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.NOSArtikel:
                    return TaldeVik.DBCode.DBGetText(117, 2, 94, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.VerschiebeNrVorhanden:
                    return TaldeVik.DBCode.DBGetText(117, 2, 110, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.VerschiebeNrFalsch:
                    return TaldeVik.DBCode.DBGetText(117, 2, 111, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.VerschiebeStatusFalsch:
                    return TaldeVik.DBCode.DBGetText(117, 2, 112, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.VerschiebePositionErledigt:
                    return TaldeVik.DBCode.DBGetText(117, 2, 113, "", "", "", strLanguage);
                case Misc.BackOfficeFehlerCode.VerschiebeArtFalsch:
                    return TaldeVik.DBCode.DBGetText(117, 2, 114, "", "", "", strLanguage);
                // A code without its own case falls back to a generic text that receives the raw
                // m_iFehler.
                default:
                    return TaldeVik.DBCode.DBGetText(117, 2, 74, m_iFehler, "", "", strLanguage);
            }
        }
        /*****************************************************************************
         *  Ende der Klassen
         *
         *****************************************************************************/
    }
}
