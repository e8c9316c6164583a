/*
 * Keeps one order as a RUESTKOP header row plus its RUESTPOS position rows, caching header fields
 * in memory and reading or writing them through lazily opened DBDatei handles whose cursors are
 * shared by all methods. The static createRuestAuftrag overloads gather WV_KOPF movements for a
 * VONFIL/ANFIL pair that are not yet on an order, append one RUESTPOS row per WV_POS size with a
 * positive quantity, and stamp LIEF_STATI, LIEF_NR and RUEST_ID on each movement. Instances then
 * move the header STATUS from STATKOPF_OFFEN to STATKOPF_BEARBEITET (aktualisierePosition),
 * STATKOPF_GEBUCHT (buche) and STATKOPF_GEDRUCKT (druckeLieferscheine), while storniere resets the
 * positions to open. Getters cache until asked with bRefresh, and setters either only cache
 * (bWrite false, later written by insert) or seek, record-lock, Put and unlock the header.
 * Separately, sperre, entsperre and werSperrt keep a per-order .LOCK file that holds the locking
 * user's id.
 */
namespace MiroRo.Umlagern
{
    using TaldeVik;
    using HisExc;
    using MiroRo;
    using MiroRo.Artikel;
    using MiroRo.Filter;
    using MiroRo.Misc;
    using HisUsr;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;

    /// <summary>
    /// Instances order by getId through CompareTo, which getRuestAuftraege relies on when it sorts
    /// its ArrayList; the m_bIstPersistent, m_bLocked and m_bDisposed flags used throughout are
    /// inherited from AI_Modell.
    /// </summary>
    public class AI_UmlRuest : AI_Modell, IComparable
    {
        /// <summary>
        /// Table name used both to open the header file and to select its default index; seekIt and
        /// loesche select by this name before hard-seeking the zero-padded ID, and setStation(int)
        /// passes it to DBGetFeldLen when no header row is loaded.
        /// </summary>
        protected string m_strNameRUESTKOP = "RUESTKOP";
        /// <summary>
        /// Table and default index name for the positions; seekRUESTPOS falls back to it when no
        /// index name is given, and position walks then run in that index order, which starts with
        /// the zero-padded order ID.
        /// </summary>
        protected string m_strNameRUESTPOS = "RUESTPOS";
        /// <summary>
        /// Header status codes are single characters whose string order matters: a blank sorts
        /// before "1", "2" and "3", so buche rejects anything at or past STATKOPF_GEBUCHT with one
        /// CompareTo, and getRuestAuftraege stops reading once STATUS compares greater than
        /// STATKOPF_GEBUCHT.
        /// </summary>
        protected static string s_strSTATKOPF_OFFEN = " ";
        protected static string s_strSTATKOPF_BEARBEITET = "1";
        protected static string s_strSTATKOPF_GEBUCHT = "2";
        protected static string s_strSTATKOPF_GEDRUCKT = "3";
        /// <summary>
        /// Position status codes; getPositionen keeps the smallest status of a merged group, so
        /// with a blank, "0" and "1" an open row wins over a returned one, and a returned one wins
        /// over a finished one.
        /// </summary>
        protected static string s_strSTATPOS_OFFEN = " ";
        protected static string s_strSTATPOS_ZURUECK = "0";
        protected static string s_strSTATPOS_ERLEDIGT = "1";
        /// <summary>
        /// Handle and writer of this order's .LOCK file, set by sperre and cleared by entsperre,
        /// reset and Dispose; only entsperre also deletes the file.
        /// </summary>
        private FileStream s_fs;
        private BinaryWriter s_writer;
        /// <summary>
        /// Cached header values; null strings, -1 counters and DateTime.MaxValue mean not yet read,
        /// which is how the getters decide whether to seek. m_iId is also the key of every seek, so
        /// it must be positive before seekIt or seekRUESTPOS can find anything.
        /// </summary>
        protected int m_iId;
        protected string m_strLager;
        protected string m_strFiliale;
        protected string m_strEtage;
        /// <summary>
        /// Held as DateTime.MaxValue when unknown, because an empty stored date comes back from
        /// GetDatum as DateTime.MinValue and is mapped to MaxValue wherever ERFDAT is read.
        /// </summary>
        protected DateTime m_dtErfDat;
        protected string m_strStation;
        protected string m_strStatus;
        protected string m_strFertig;
        protected int m_iLastUser;
        protected int m_iAnzArti;
        protected int m_iMengeGes;
        protected int m_iMengeOffen;
        /// <summary>
        /// Table handles created on first use and kept across calls, so their cursors are shared
        /// state: seekIt leaves m_RUESTKOP on this order's row, and the getters, setters and record
        /// locks that follow act on whatever row that cursor is on. closeDateien closes them but
        /// keeps the objects; Dispose releases them.
        /// </summary>
        protected DBDatei m_RUESTKOP;
        protected DBDatei m_RUESTPOS;
        protected DBDatei m_ARTIKEL;
        protected DBDatei m_WV_KOPF;
        protected DBDatei m_WV_POS;
        /// <summary>
        /// Process-wide cache for the istKundeRennenorn property: -1 means the system flag has not
        /// been read yet, 1 and 0 hold the result.
        /// </summary>
        private static int s_iKundeRennenorn = -1;

        /// <summary>
        /// Read-only accessors so other classes compare against the same strings that this class
        /// writes to RUESTKOP.STATUS and RUESTPOS.STATUS.
        /// </summary>
        public static string STATKOPF_OFFEN
        {
            get
            {
                return s_strSTATKOPF_OFFEN;
            }
        }

        public static string STATKOPF_BEARBEITET
        {
            get
            {
                return s_strSTATKOPF_BEARBEITET;
            }
        }

        public static string STATKOPF_GEBUCHT
        {
            get
            {
                return s_strSTATKOPF_GEBUCHT;
            }
        }

        public static string STATKOPF_GEDRUCKT
        {
            get
            {
                return s_strSTATKOPF_GEDRUCKT;
            }
        }

        public static string STATPOS_OFFEN
        {
            get
            {
                return s_strSTATPOS_OFFEN;
            }
        }

        public static string STATPOS_ZURUECK
        {
            get
            {
                return s_strSTATPOS_ZURUECK;
            }
        }

        public static string STATPOS_ERLEDIGT
        {
            get
            {
                return s_strSTATPOS_ERLEDIGT;
            }
        }

        /// <summary>
        /// Starts with every cache field at its not-loaded sentinel and no table open; such an
        /// instance only gets a header row through insert or load.
        /// </summary>
        public AI_UmlRuest()
        {
            this.reset();
        }

        /// <summary>
        /// When no header with this ID exists the instance simply stays non-persistent, so callers
        /// check Persistent or istPersistent rather than catching an exception.
        /// </summary>
        public AI_UmlRuest(int iID) : this()
        {
            if (this.load(iID))
            {
                this.m_bIstPersistent = true;
            }
        }

        /// <summary>
        /// Used by getRuestAuftraege to wrap the row its own RUESTKOP handle is on: the values are
        /// copied, but the handle is not kept, so this instance opens its own handle on the first
        /// later seek. STATION is not copied and is read lazily by getStation.
        /// </summary>
        protected AI_UmlRuest(DBDatei RUESTKOP) : this()
        {
            this.m_bIstPersistent = true;
            this.m_iId = RUESTKOP.GetInt("ID");
            this.m_strLager = RUESTKOP.GetStr("LAGER");
            this.m_strFiliale = RUESTKOP.GetStr("FILIALE");
            this.m_strEtage = RUESTKOP.GetStr("ETAGE");
            this.m_dtErfDat = RUESTKOP.GetDatum("ERFDAT");
            if (this.m_dtErfDat == DateTime.MinValue)
            {
                this.m_dtErfDat = DateTime.MaxValue;
            }
            this.m_iAnzArti = RUESTKOP.GetInt("ANZ_ARTI");
            this.m_iMengeGes = RUESTKOP.GetInt("MENGE_GES");
            this.m_iMengeOffen = RUESTKOP.GetInt("MENGEOFFEN");
            this.m_strStatus = RUESTKOP.GetStr("STATUS");
            this.m_strFertig = RUESTKOP.GetStr("FERTIG");
        }

        /// <summary>
        /// Clears the caches only when the instance already held an order, so loading into a fresh
        /// object skips the extra reset. seekIt(true) forces select and hard seek even on an open
        /// handle; on success ID is re-read from the row, on failure m_iId keeps iID and the return
        /// value is whatever m_bIstPersistent already held, because only the success branch here
        /// sets it.
        /// </summary>
        public bool load(int iID)
        {
            if (this.istPersistent(false) || (this.m_iId > 0))
            {
                this.reset();
            }
            this.m_iId = iID;
            if (this.seekIt(true) == 0)
            {
                this.m_bIstPersistent = true;
                this.m_iId = this.m_RUESTKOP.GetInt("ID");
            }
            return this.m_bIstPersistent;
        }

        /// <summary>
        /// Brings the instance back to its not-loaded values: a held order lock file is closed but
        /// not deleted, and the table handles are closed but not disposed, so the next seek can
        /// reopen them.
        /// </summary>
        public void reset()
        {
            base.init();
            this.m_iId = 0;
            this.m_strLager = null;
            this.m_strFiliale = null;
            this.m_strEtage = null;
            this.m_dtErfDat = DateTime.MaxValue;
            this.m_strStation = null;
            this.m_strStatus = null;
            this.m_strFertig = null;
            this.m_iLastUser = -1;
            this.m_iAnzArti = -1;
            this.m_iMengeGes = -1;
            this.m_iMengeOffen = -1;
            if (this.s_writer != null)
            {
                this.s_writer.Close();
                this.s_writer = null;
            }
            if (this.s_fs != null)
            {
                this.s_fs.Close();
                this.s_fs = null;
            }
            this.closeDateien();
        }

        /// <summary>
        /// The finalizer passes false, so Dispose only sets the disposed flag and leaves the file
        /// and table handles to their own finalization.
        /// </summary>
        ~AI_UmlRuest()
        {
            this.Dispose(false);
        }

        /// <summary>
        /// Guarded by m_bDisposed so the work runs once; with disposing true it closes the lock
        /// file, closes open tables and then disposes each DBDatei that was created.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!this.m_bDisposed)
            {
                if (disposing)
                {
                    if (this.s_writer != null)
                    {
                        this.s_writer.Close();
                        this.s_writer = null;
                    }
                    if (this.s_fs != null)
                    {
                        this.s_fs.Close();
                        this.s_fs = null;
                    }
                    this.closeDateien();
                    if (this.m_RUESTKOP != null)
                    {
                        this.m_RUESTKOP.Dispose();
                    }
                    if (this.m_RUESTPOS != null)
                    {
                        this.m_RUESTPOS.Dispose();
                    }
                    if (this.m_ARTIKEL != null)
                    {
                        this.m_ARTIKEL.Dispose();
                    }
                    if (this.m_WV_KOPF != null)
                    {
                        this.m_WV_KOPF.Dispose();
                    }
                    if (this.m_WV_POS != null)
                    {
                        this.m_WV_POS.Dispose();
                    }
                }
                this.m_bDisposed = true;
            }
        }

        /// <summary>
        /// With bRefresh a full load runs, which resets every cached value and hard-seeks the
        /// header, so it both checks that the row still exists and discards stale caches; without
        /// it only the inherited validity flag is read, with no database access.
        /// </summary>
        public override bool istPersistent(bool bRefresh)
        {
            if (bRefresh)
            {
                if (this.m_iId <= 0)
                {
                    return false;
                }
                return this.load(this.m_iId);
            }
            return base.istGueltig();
        }

        /// <summary>
        /// Closes only handles that report isValid; the DBDatei objects stay assigned, and the seek
        /// helpers call OpenDatei again when a handle is not valid.
        /// </summary>
        public override void closeDateien()
        {
            if ((this.m_RUESTKOP != null) && this.m_RUESTKOP.isValid())
            {
                this.m_RUESTKOP.close();
            }
            if ((this.m_RUESTPOS != null) && this.m_RUESTPOS.isValid())
            {
                this.m_RUESTPOS.close();
            }
            if ((this.m_ARTIKEL != null) && this.m_ARTIKEL.isValid())
            {
                this.m_ARTIKEL.close();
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

        /// <summary>
        /// Takes a cross-process order lock by holding a file named from DBCode.GetUSER(),
        /// "UMLRUEST", the stored ID text and ".LOCK". FileShare.Read lets others open it only for
        /// reading, which is how werSperrt tells a held lock from a leftover file. Returns true at
        /// once if this instance already holds the file, and false if the header cannot be found or
        /// the file is held elsewhere (IOException).
        /// </summary>
        public bool sperre()
        {
            if (!this.Persistent)
            {
                return false;
            }
            if (this.s_fs != null)
            {
                return true;
            }
            if (this.seekIt(false) != 0)
            {
                return false;
            }
            try
            {
                // OpenOrCreate also reuses a file left behind by a process that no longer holds
                // it; the id written next overwrites its first four bytes.
                this.s_fs = new FileStream(DBCode.GetUSER() + "UMLRUEST" + this.m_RUESTKOP.GetStr("ID") + ".LOCK", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read);
            }
            catch (IOException)
            {
                return false;
            }
            this.s_writer = new BinaryWriter(this.s_fs);
            // The current user's id is written as a 4-byte Int32 and flushed at once so werSperrt
            // in another process can read it while this stream stays open.
            this.s_writer.Write(((USR_User) USR_HisMandant.Exemplar()).GetId());
            this.s_writer.Flush();
            return true;
        }

        /// <summary>
        /// Releases only what sperre created in this instance and does nothing for a non-persistent
        /// instance, so sperre and entsperre have to be paired while the order is still loaded.
        /// </summary>
        public void entsperre()
        {
            if (this.Persistent)
            {
                if (this.s_writer != null)
                {
                    this.s_writer.Close();
                    this.s_writer = null;
                }
                if (this.s_fs != null)
                {
                    this.s_fs.Close();
                    // The stream is closed first so the file is no longer held by this process
                    // when File.Delete runs.
                    File.Delete(this.s_fs.Name);
                    this.s_fs = null;
                }
            }
        }

        /// <summary>
        /// Returns 0 when nobody holds the lock, the id stored by the holder when it is held, and
        /// -1 when the file is held but cannot even be opened for reading. Example: process A holds
        /// the file via sperre for user 17; here the read-write open fails with an IOException, the
        /// read-only open succeeds because A allows readers, and 17 is read back. Called on the
        /// holding instance itself, it returns its own id the same way.
        /// </summary>
        public int werSperrt()
        {
            if (!this.Persistent)
            {
                return 0;
            }
            if (this.seekIt(false) != 0)
            {
                return 0;
            }
            FileStream fs = null;
            try
            {
                // A successful read-write open shows that no handle with the FileShare.Read
                // restriction of sperre is open, so the order counts as unlocked even though the
                // file exists.
                fs = new FileStream(DBCode.GetUSER() + "UMLRUEST" + this.m_RUESTKOP.GetStr("ID") + ".LOCK", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
                fs.Close();
                return 0;
            }
            catch (FileNotFoundException)
            {
                return 0;
            }
            catch (IOException)
            {
            }
            // Reached only when the first open failed with an IOException other than
            // file-not-found, meaning another handle blocks writing; a read-only open is still
            // allowed by the holder's FileShare.Read.
            try
            {
                fs = new FileStream(DBCode.GetUSER() + "UMLRUEST" + this.m_RUESTKOP.GetStr("ID") + ".LOCK", FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            }
            catch (FileNotFoundException)
            {
                return 0;
            }
            catch (IOException)
            {
                return -1;
            }
            BinaryReader reader = null;
            try
            {
                reader = new BinaryReader(fs);
                // Reads the Int32 that sperre wrote; a file shorter than four bytes makes
                // ReadInt32 throw EndOfStreamException, which is not caught here, while the
                // finally still closes reader and stream.
                return reader.ReadInt32();
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                }
                if (fs != null)
                {
                    fs.Close();
                }
            }
        }

        public int getId()
        {
            return this.getId(false);
        }

        /// <summary>
        /// A positive cached ID is returned without touching the database; otherwise, or with
        /// bRefresh, the header is sought and ID re-read. Returns 0 for a non-persistent or unfound
        /// order, which seekRUESTPOS and loesche treat as no order.
        /// </summary>
        public int getId(bool bRefresh)
        {
            if (!bRefresh && (this.m_iId > 0))
            {
                return this.m_iId;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return 0;
            }
            this.m_iId = this.m_RUESTKOP.GetInt("ID");
            return this.m_iId;
        }

        public string getStatus()
        {
            return this.getStatus(false);
        }

        /// <summary>
        /// Unlike the other string getters this returns null, not string.Empty, when nothing is
        /// cached and the header cannot be read; buche calls CompareTo on the result, so it needs a
        /// loaded order. buche and druckeLieferscheine pass bRefresh to get the value currently
        /// stored.
        /// </summary>
        public string getStatus(bool bRefresh)
        {
            if (!bRefresh && (this.m_strStatus != null))
            {
                return this.m_strStatus;
            }
            if (this.Persistent && (this.seekIt(bRefresh) == 0))
            {
                this.m_strStatus = this.m_RUESTKOP.GetStr("STATUS");
            }
            return this.m_strStatus;
        }

        public bool getFertig()
        {
            return this.getFertig(false);
        }

        /// <summary>
        /// "J" and "j" count as finished, any other value including "N" or a blank as not finished;
        /// with no cache and no readable header the result is false.
        /// </summary>
        public bool getFertig(bool bRefresh)
        {
            if (!bRefresh && (this.m_strFertig != null))
            {
                return ((this.m_strFertig == "J") || (this.m_strFertig == "j"));
            }
            if (this.Persistent && (this.seekIt(bRefresh) == 0))
            {
                this.m_strFertig = this.m_RUESTKOP.GetStr("FERTIG");
            }
            return ((this.m_strFertig != null) && ((this.m_strFertig == "J") || (this.m_strFertig == "j")));
        }

        public string getLager()
        {
            return this.getLager(false);
        }

        /// <summary>
        /// On failure string.Empty is returned without being cached, so the next call tries the
        /// database again; getFiliale, getEtage and getStation follow the same pattern.
        /// </summary>
        public string getLager(bool bRefresh)
        {
            if (!bRefresh && (this.m_strLager != null))
            {
                return this.m_strLager;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return string.Empty;
            }
            this.m_strLager = this.m_RUESTKOP.GetStr("LAGER");
            return this.m_strLager;
        }

        public string getFiliale()
        {
            return this.getFiliale(false);
        }

        public string getFiliale(bool bRefresh)
        {
            if (!bRefresh && (this.m_strFiliale != null))
            {
                return this.m_strFiliale;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return string.Empty;
            }
            this.m_strFiliale = this.m_RUESTKOP.GetStr("FILIALE");
            return this.m_strFiliale;
        }

        public string getEtage()
        {
            return this.getEtage(false);
        }

        public string getEtage(bool bRefresh)
        {
            if (!bRefresh && (this.m_strEtage != null))
            {
                return this.m_strEtage;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return string.Empty;
            }
            this.m_strEtage = this.m_RUESTKOP.GetStr("ETAGE");
            return this.m_strEtage;
        }

        public string getStation()
        {
            return this.getStation(false);
        }

        /// <summary>
        /// The RUESTKOP constructor does not copy STATION, so for orders from getRuestAuftraege the
        /// first call here seeks the header.
        /// </summary>
        public string getStation(bool bRefresh)
        {
            if (!bRefresh && (this.m_strStation != null))
            {
                return this.m_strStation;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return string.Empty;
            }
            this.m_strStation = this.m_RUESTKOP.GetStr("STATION");
            return this.m_strStation;
        }

        public DateTime getErfDat()
        {
            return this.getErfDat(false);
        }

        /// <summary>
        /// The cache test uses DateTime.MaxValue as the not-loaded marker, so an order with an
        /// empty ERFDAT is sought again on every call and keeps returning MaxValue.
        /// </summary>
        public DateTime getErfDat(bool bRefresh)
        {
            if (!bRefresh && (this.m_dtErfDat != DateTime.MaxValue))
            {
                return this.m_dtErfDat;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return DateTime.MaxValue;
            }
            this.m_dtErfDat = this.m_RUESTKOP.GetDatum("ERFDAT");
            if (this.m_dtErfDat == DateTime.MinValue)
            {
                this.m_dtErfDat = DateTime.MaxValue;
            }
            return this.m_dtErfDat;
        }

        public int getAnzArti()
        {
            return this.getAnzArti(false);
        }

        /// <summary>
        /// Counters use -1 as not loaded, so a stored 0 is cached like any other value; on failure
        /// 0 is returned without caching. getMengeGes and getMengeOffen follow the same rule.
        /// </summary>
        public int getAnzArti(bool bRefresh)
        {
            if (!bRefresh && (this.m_iAnzArti >= 0))
            {
                return this.m_iAnzArti;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return 0;
            }
            this.m_iAnzArti = this.m_RUESTKOP.GetInt("ANZ_ARTI");
            return this.m_iAnzArti;
        }

        public int getMengeGes()
        {
            return this.getMengeGes(false);
        }

        public int getMengeGes(bool bRefresh)
        {
            if (!bRefresh && (this.m_iMengeGes >= 0))
            {
                return this.m_iMengeGes;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return 0;
            }
            this.m_iMengeGes = this.m_RUESTKOP.GetInt("MENGE_GES");
            return this.m_iMengeGes;
        }

        public int getMengeOffen()
        {
            return this.getMengeOffen(false);
        }

        public int getMengeOffen(bool bRefresh)
        {
            if (!bRefresh && (this.m_iMengeOffen >= 0))
            {
                return this.m_iMengeOffen;
            }
            if (!this.Persistent || (this.seekIt(bRefresh) != 0))
            {
                return 0;
            }
            this.m_iMengeOffen = this.m_RUESTKOP.GetInt("MENGEOFFEN");
            return this.m_iMengeOffen;
        }

        /// <summary>
        /// Returns the positions merged per location, article and size and sorted by location and
        /// article, or an empty array when the order is not persistent or has no RUESTPOS rows. The
        /// merge joins only rows that are adjacent in the RUESTPOS index, so it depends on that
        /// index placing rows with the same location, article and size together.
        /// </summary>
        public structRuestPos[] getPositionen()
        {
            if (!this.istPersistent() || (this.seekRUESTPOS() != 0))
            {
                return new structRuestPos[0];
            }
            // The row found by the seek becomes the first group; every entry gets the header
            // FILIALE as m_strAnFil, while the invoice, container and record fields stay empty or
            // zero.
            ArrayList listPos = new ArrayList();
            int id = this.getId();
            string strFiliale = this.getFiliale();
            structRuestPos item = new structRuestPos {
                m_strFil = this.m_RUESTPOS.GetStr("LAGR_FIL"),
                m_strEtage = this.m_RUESTPOS.GetStr("LAGR_ETAGE"),
                m_strGang = this.m_RUESTPOS.GetStr("LAGR_GANG"),
                m_strRegal = this.m_RUESTPOS.GetStr("LAGR_REGAL"),
                m_strFach = this.m_RUESTPOS.GetStr("LAGR_FACH"),
                m_strIArtNr = this.m_RUESTPOS.GetStr("IARTNR"),
                m_iGr = this.m_RUESTPOS.GetInt("GROESSE"),
                m_strArtikNr = this.m_RUESTPOS.GetStr("ARTIKEL_NR"),
                m_strGrBez = this.m_RUESTPOS.GetStr("GROESS_BEZ"),
                m_iSoll = this.m_RUESTPOS.GetInt("MENGE_SOLL"),
                m_iIst = this.m_RUESTPOS.GetInt("MENGE_IST"),
                m_strStatus = this.m_RUESTPOS.GetStr("STATUS"),
                m_strAnFil = strFiliale,
                m_strRechNr = string.Empty,
                m_strRechPos = string.Empty,
                m_iContainer = 0,
                m_iRecNo = 0
            };
            // Each pass skips to the next row and either folds it into the current group or closes
            // the group. Example: rows (location L, article 123, size 2, SOLL 3, IST 1, STATUS
            // "1") and (same keys, SOLL 2, IST 0, STATUS blank) give one entry with SOLL 5, IST 1
            // and STATUS blank, because the smaller status string is kept.
            while (true)
            {
                this.m_RUESTPOS.HISSkip();
                // Leaving this order's ID or reaching eof closes the last group, so a successful
                // seek yields at least one entry.
                if (this.m_RUESTPOS.eof() || (id != this.m_RUESTPOS.GetInt("ID")))
                {
                    listPos.Add(item);
                    break;
                }
                // ARTIKEL_NR and GROESS_BEZ are not part of the comparison and keep the values
                // read from the first row of the group.
                if ((item.m_strFil == this.m_RUESTPOS.GetStr("LAGR_FIL")) && (item.m_strEtage == this.m_RUESTPOS.GetStr("LAGR_ETAGE")) && (item.m_strGang == this.m_RUESTPOS.GetStr("LAGR_GANG")) && (item.m_strRegal == this.m_RUESTPOS.GetStr("LAGR_REGAL")) && (item.m_strFach == this.m_RUESTPOS.GetStr("LAGR_FACH")) && (item.m_strIArtNr == this.m_RUESTPOS.GetStr("IARTNR")) && (item.m_iGr == this.m_RUESTPOS.GetInt("GROESSE")))
                {
                    item.m_iSoll += this.m_RUESTPOS.GetInt("MENGE_SOLL");
                    item.m_iIst += this.m_RUESTPOS.GetInt("MENGE_IST");
                    if (item.m_strStatus.CompareTo(this.m_RUESTPOS.GetStr("STATUS")) > 0)
                    {
                        item.m_strStatus = this.m_RUESTPOS.GetStr("STATUS");
                    }
                }
                else
                {
                    // structRuestPos is a value type, so Add stores a boxed copy and the same
                    // local can be overwritten for the next group without changing the entry just
                    // added.
                    listPos.Add(item);
                    item.m_strFil = this.m_RUESTPOS.GetStr("LAGR_FIL");
                    item.m_strEtage = this.m_RUESTPOS.GetStr("LAGR_ETAGE");
                    item.m_strGang = this.m_RUESTPOS.GetStr("LAGR_GANG");
                    item.m_strRegal = this.m_RUESTPOS.GetStr("LAGR_REGAL");
                    item.m_strFach = this.m_RUESTPOS.GetStr("LAGR_FACH");
                    item.m_strIArtNr = this.m_RUESTPOS.GetStr("IARTNR");
                    item.m_iGr = this.m_RUESTPOS.GetInt("GROESSE");
                    item.m_strArtikNr = this.m_RUESTPOS.GetStr("ARTIKEL_NR");
                    item.m_strGrBez = this.m_RUESTPOS.GetStr("GROESS_BEZ");
                    item.m_iSoll = this.m_RUESTPOS.GetInt("MENGE_SOLL");
                    item.m_iIst = this.m_RUESTPOS.GetInt("MENGE_IST");
                    item.m_strStatus = this.m_RUESTPOS.GetStr("STATUS");
                    item.m_strAnFil = strFiliale;
                    item.m_strRechNr = string.Empty;
                    item.m_strRechPos = string.Empty;
                    item.m_iContainer = 0;
                }
            }
            if (listPos.Count > 0)
            {
                SortComparerForStructRuestPos comparer;
                // The sort order depends on the system flag behind istKundeRennenorn, read once
                // per process.
                if (istKundeRennenorn)
                {
                    comparer = new SortComparerForStructRuestPosForRennenorn();
                }
                else
                {
                    comparer = new SortComparerForStructRuestPos();
                }
                // Both comparers unbox each element to structRuestPos and compare the location
                // parts first, then IARTNR as a number, then the size.
                listPos.Sort(comparer);
            }
            structRuestPos[] posArray = new structRuestPos[listPos.Count];
            for (int i = 0; i < listPos.Count; i++)
            {
                posArray[i] = (structRuestPos) listPos[i];
            }
            return posArray;
        }

        public bool setStatus(string strStatus)
        {
            return this.setStatus(strStatus, true);
        }

        /// <summary>
        /// Shared shape of all setters: bWrite false only changes the cache, so a value set before
        /// insert is written by insert; bWrite true seeks, record-locks the header, writes, and
        /// updates the cache only if Put returned 0. The seek is not forced, so on an already open
        /// handle it writes to the row the cursor is on, which must still be this order's row from
        /// an earlier seek. m_bLocked is cleared on entry and set only when HISLock fails, so
        /// callers can tell a lock conflict from a missing row.
        /// </summary>
        public bool setStatus(string strStatus, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_strStatus = strStatus;
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("STATUS", strStatus) == 0)
                {
                    this.m_strStatus = strStatus;
                }
                else
                {
                    bOk = false;
                }
                // The record lock is released whether or not Put succeeded.
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setFertig(bool bFertig)
        {
            return this.setFertig(bFertig, true);
        }

        /// <summary>
        /// Stored as "J" or "N", the values getFertig, getUnFertigePositionen and the static
        /// aktualisierePosition work with.
        /// </summary>
        public bool setFertig(bool bFertig, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_strFertig = bFertig ? "J" : "N";
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                string strFertig = bFertig ? "J" : "N";
                if (this.m_RUESTKOP.Put("FERTIG", strFertig) == 0)
                {
                    this.m_strFertig = strFertig;
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setLager(string strLager)
        {
            return this.setLager(strLager, true);
        }

        /// <summary>
        /// string.Copy throws ArgumentNullException for null, so a null location fails in the
        /// cache-only path and when updating the cache after a write; setFiliale, setEtage and
        /// setStation(string) behave the same.
        /// </summary>
        public bool setLager(string strLager, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_strLager = string.Copy(strLager);
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("LAGER", strLager) == 0)
                {
                    this.m_strLager = string.Copy(strLager);
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setFiliale(string strFiliale)
        {
            return this.setFiliale(strFiliale, true);
        }

        public bool setFiliale(string strFiliale, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_strFiliale = string.Copy(strFiliale);
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("FILIALE", strFiliale) == 0)
                {
                    this.m_strFiliale = string.Copy(strFiliale);
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setEtage(string strEtage)
        {
            return this.setEtage(strEtage, true);
        }

        public bool setEtage(string strEtage, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_strEtage = string.Copy(strEtage);
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("ETAGE", strEtage) == 0)
                {
                    this.m_strEtage = string.Copy(strEtage);
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setStation(int iStation)
        {
            return this.setStation(iStation, true);
        }

        /// <summary>
        /// Formats the number zero-padded to the STATION field width before delegating. The format
        /// is built in two steps: for width 3 the outer Format turns "{{0:D0{0}}}" into "{0:D03}",
        /// and station 7 then becomes "007". The width comes from the header handle when the order
        /// is persistent, otherwise from the table definition by name.
        /// </summary>
        public bool setStation(int iStation, bool bWrite)
        {
            string strFormat;
            if (this.istPersistent())
            {
                strFormat = string.Format("{{0:D0{0}}}", this.m_RUESTKOP.GetFeldLen("STATION"));
            }
            else
            {
                strFormat = string.Format("{{0:D0{0}}}", DBCode.DBGetFeldLen(this.m_strNameRUESTKOP, "STATION"));
            }
            return this.setStation(string.Format(strFormat, iStation), bWrite);
        }

        public bool setStation(string strStation)
        {
            return this.setStation(strStation, true);
        }

        public bool setStation(string strStation, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_strStation = string.Copy(strStation);
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("STATION", strStation) == 0)
                {
                    this.m_strStation = string.Copy(strStation);
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setLastUser(int iLastUser)
        {
            return this.setLastUser(iLastUser, true);
        }

        /// <summary>
        /// Negative ids are refused before anything is written, after m_bLocked has already been
        /// cleared. LASTUSER is written as text zero-padded to its field width, the same way as ID
        /// and STATION.
        /// </summary>
        public bool setLastUser(int iLastUser, bool bWrite)
        {
            this.m_bLocked = false;
            if (iLastUser < 0)
            {
                return false;
            }
            bool bOk = true;
            if (!bWrite)
            {
                this.m_iLastUser = iLastUser;
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                string strFormat = string.Format("{{0:D0{0}}}", this.m_RUESTKOP.GetFeldLen("LASTUSER"));
                if (this.m_RUESTKOP.Put("LASTUSER", string.Format(strFormat, iLastUser)) == 0)
                {
                    this.m_iLastUser = iLastUser;
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setLastUser()
        {
            return this.setLastUser(true);
        }

        /// <summary>
        /// Uses the id of the user object returned by USR_HisMandant.Exemplar();
        /// aktualisierePosition, buche, storniere and druckeLieferscheine call this after changing
        /// an order.
        /// </summary>
        public bool setLastUser(bool bWrite)
        {
            return this.setLastUser(((USR_User) USR_HisMandant.Exemplar()).GetId(), bWrite);
        }

        public bool setAnzArti(int iAnz)
        {
            return this.setAnzArti(iAnz, true);
        }

        /// <summary>
        /// ANZ_ARTI, MENGE_GES and MENGEOFFEN are written through the int overload of Put rather
        /// than as padded text.
        /// </summary>
        public bool setAnzArti(int iAnz, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_iAnzArti = iAnz;
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("ANZ_ARTI", iAnz) == 0)
                {
                    this.m_iAnzArti = iAnz;
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setMengeGes(int iAnz)
        {
            return this.setMengeGes(iAnz, true);
        }

        public bool setMengeGes(int iAnz, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_iMengeGes = iAnz;
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("MENGE_GES", iAnz) == 0)
                {
                    this.m_iMengeGes = iAnz;
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        public bool setMengeOffen(int iAnz)
        {
            return this.setMengeOffen(iAnz, true);
        }

        public bool setMengeOffen(int iAnz, bool bWrite)
        {
            this.m_bLocked = false;
            bool bOk = true;
            if (!bWrite)
            {
                this.m_iMengeOffen = iAnz;
            }
            else if (this.seekIt(false) != 0)
            {
                bOk = false;
            }
            else if (!this.m_RUESTKOP.HISLock())
            {
                this.m_bLocked = true;
                bOk = false;
            }
            else
            {
                if (this.m_RUESTKOP.Put("MENGEOFFEN", iAnz) == 0)
                {
                    this.m_iMengeOffen = iAnz;
                }
                else
                {
                    bOk = false;
                }
                this.m_RUESTKOP.unlock();
            }
            return bOk;
        }

        /// <summary>
        /// Books the counted quantity elem.m_iIst against the RUESTPOS rows behind one merged entry
        /// from getPositionen. It returns false without changes when the extended location setting
        /// is off, the file cannot be opened or no row matches, and true once the header has been
        /// marked STATKOPF_BEARBEITET.
        /// </summary>
        public virtual bool aktualisierePosition(structRuestPos elem, string strStatus)
        {
            using (AI_Einstellungen einstellungen = new AI_Einstellungen())
            {
                if (!einstellungen.getLagerortErweitert())
                {
                    return false;
                }
                if (this.m_RUESTPOS == null)
                {
                    this.m_RUESTPOS = new DBDatei();
                }
                if (!this.m_RUESTPOS.isValid() && (this.m_RUESTPOS.OpenDatei(this.m_strNameRUESTPOS) != 0))
                {
                    return false;
                }
                this.m_RUESTPOS.select(this.m_strNameRUESTPOS);
                // Each location part is right-padded with spaces to its field width so that the
                // concatenated key lines up with the fixed-width index fields; the size is
                // appended zero-padded (width 2, size 5 gives "05"), and seekRUESTPOS puts the
                // zero-padded order ID in front.
                string strFil = elem.m_strFil;
                if (strFil.Length < this.m_RUESTPOS.GetFeldLen("LAGR_FIL"))
                {
                    strFil = strFil + new string(' ', this.m_RUESTPOS.GetFeldLen("LAGR_FIL") - strFil.Length);
                }
                string strEtage = elem.m_strEtage;
                if (strEtage.Length < this.m_RUESTPOS.GetFeldLen("LAGR_ETAGE"))
                {
                    strEtage = strEtage + new string(' ', this.m_RUESTPOS.GetFeldLen("LAGR_ETAGE") - strEtage.Length);
                }
                string strGang = elem.m_strGang;
                if (strGang.Length < this.m_RUESTPOS.GetFeldLen("LAGR_GANG"))
                {
                    strGang = strGang + new string(' ', this.m_RUESTPOS.GetFeldLen("LAGR_GANG") - strGang.Length);
                }
                string strRegal = elem.m_strRegal;
                if (strRegal.Length < this.m_RUESTPOS.GetFeldLen("LAGR_REGAL"))
                {
                    strRegal = strRegal + new string(' ', this.m_RUESTPOS.GetFeldLen("LAGR_REGAL") - strRegal.Length);
                }
                string strFach = elem.m_strFach;
                if (strFach.Length < this.m_RUESTPOS.GetFeldLen("LAGR_FACH"))
                {
                    strFach = strFach + new string(' ', this.m_RUESTPOS.GetFeldLen("LAGR_FACH") - strFach.Length);
                }
                string strKey = strFil + strEtage + strGang + strRegal + strFach + elem.m_strIArtNr;
                strKey = strKey + string.Format(string.Format("{{0:D0{0}}}", this.m_RUESTPOS.GetFeldLen("GROESSE")), elem.m_iGr);
                if (this.seekRUESTPOS(strKey) != 0)
                {
                    return false;
                }
                // iRest is the count still to distribute; rows of the same article and size are
                // filled in index order, each up to its MENGE_SOLL. Example without a status: rows
                // with SOLL 4 and 3 and a count of 5 give the first IST 4 and STATPOS_ERLEDIGT,
                // the second IST 1 and STATPOS_OFFEN.
                int iRest = elem.m_iIst;
                do
                {
                    int iSoll = this.m_RUESTPOS.GetInt("MENGE_SOLL");
                    // Returning here leaves the rows handled earlier in this call written, while
                    // the header status and last user stay unchanged.
                    if (!this.m_RUESTPOS.HISLock())
                    {
                        return false;
                    }
                    // Partial row: it takes the whole remainder. MENGEOFFEN drops by the new IST
                    // minus the old IST, or with STATPOS_ERLEDIGT by SOLL minus the old IST, so a
                    // row closed as done counts as fully picked. Example: SOLL 3, old IST 1,
                    // remainder 2 gives IST 2 and a drop of 1, or of 2 with ERLEDIGT. Once iRest
                    // is 0, later rows of the same article and size also land here and get IST 0.
                    if (iSoll > iRest)
                    {
                        int iOffenNeu = 0;
                        if ((strStatus != null) && (strStatus == STATPOS_ERLEDIGT))
                        {
                            iOffenNeu = iSoll;
                        }
                        else
                        {
                            iOffenNeu = iRest;
                        }
                        iOffenNeu -= this.m_RUESTPOS.GetInt("MENGE_IST");
                        this.m_RUESTPOS.Put("MENGE_IST", iRest);
                        // A null or empty status is written as STATPOS_OFFEN, any other value as
                        // passed in.
                        if ((strStatus == null) || (strStatus == string.Empty))
                        {
                            this.m_RUESTPOS.Put("STATUS", STATPOS_OFFEN);
                        }
                        else
                        {
                            this.m_RUESTPOS.Put("STATUS", strStatus);
                        }
                        this.m_RUESTPOS.unlock();
                        // setMengeOffen writes through m_RUESTKOP, so the header's open quantity
                        // follows each row immediately.
                        this.setMengeOffen(this.getMengeOffen() - iOffenNeu);
                        iRest = 0;
                    }
                    else
                    {
                        // Full row: IST becomes SOLL and the row STATPOS_ERLEDIGT, MENGEOFFEN
                        // drops by what was still missing, and the remainder shrinks by SOLL. A
                        // count larger than all rows together fills the last row only up to its
                        // SOLL, and the surplus is not stored anywhere.
                        int iErledigt = iSoll;
                        iErledigt -= this.m_RUESTPOS.GetInt("MENGE_IST");
                        this.m_RUESTPOS.Put("MENGE_IST", iSoll);
                        this.m_RUESTPOS.Put("STATUS", STATPOS_ERLEDIGT);
                        this.m_RUESTPOS.unlock();
                        this.setMengeOffen(this.getMengeOffen() - iErledigt);
                        iRest -= iSoll;
                    }
                    this.m_RUESTPOS.HISSkip();
                    // The walk stops at eof or as soon as a location part whose configured length
                    // is above zero differs from the padded value; parts configured with length 0
                    // are not compared. The do-while condition additionally stops it when article
                    // or size change.
                    if ((this.m_RUESTPOS.eof() || ((einstellungen.getLenLagerortFil() > 0) && (strFil != this.m_RUESTPOS.GetStr("LAGR_FIL")))) || (((einstellungen.getLenLagerortEtage() > 0) && (strEtage != this.m_RUESTPOS.GetStr("LAGR_ETAGE"))) || (((einstellungen.getLenLagerortGang() > 0) && (strGang != this.m_RUESTPOS.GetStr("LAGR_GANG"))) || (((einstellungen.getLenLagerortRegal() > 0) && (strRegal != this.m_RUESTPOS.GetStr("LAGR_REGAL"))) || ((einstellungen.getLenLagerortFach() > 0) && (strFach != this.m_RUESTPOS.GetStr("LAGR_FACH")))))))
                    {
                        break;
                    }
                }
                while ((elem.m_strIArtNr == this.m_RUESTPOS.GetStr("IARTNR")) && (elem.m_iGr == this.m_RUESTPOS.GetInt("GROESSE")));
                // Reached only after the loop, so the header gets STATKOPF_BEARBEITET and the
                // current user only when every row touched could be locked.
                this.setStatus(STATKOPF_BEARBEITET);
                this.setLastUser();
                return true;
            }
        }

        /// <summary>
        /// Books the order: counted rows reconcile their WV_POS quantities and stock, open rows are
        /// removed from the order, and the header ends as STATKOPF_GEBUCHT. With
        /// bOffeneAlsNichtGefunden every row is handled as counted, so no rows are removed. Rows
        /// are read through the RUESTWVP index in groups sharing IARTNR and VERSCHI_NR, each group
        /// matching one WV_KOPF record.
        /// </summary>
        public bool buche(bool bOffeneAlsNichtGefunden)
        {
            // getStatus(true) reads the stored status, so an order booked through another instance
            // since loading is also refused; GEBUCHT and GEDRUCKT both compare at or above the
            // limit and raise the localized text from DBGetText.
            if (this.getStatus(true).CompareTo(STATKOPF_GEBUCHT) >= 0)
            {
                throw new ApplicationException(DBCode.DBGetText(0x1a, 2, 12));
            }
            int id = this.getId();
            string strIArtNr = null;
            string strVerschiNr = null;
            // A null key seeks on the zero-padded ID alone; an order without positions cannot be
            // booked and throws.
            if (this.seekRUESTPOS(null, "RUESTWVP") != 0)
            {
                throw new ApplicationException(DBCode.DBGetText(0x1a, 2, 13));
            }
            strIArtNr = this.m_RUESTPOS.GetStr("IARTNR");
            strVerschiNr = this.m_RUESTPOS.GetStr("VERSCHI_NR");
            // bFertig drops to false on any counted shortfall whose WV_POS row exists; iMengeIst
            // sums counted IST in the current group; vKorrektur, vOffen and vOffenUml hold
            // per-size amounts at index size minus one; bNurOffene stays true while the group has
            // only open rows.
            bool bFertig = true;
            string strPosStatus = null;
            bool bWvGeaendert = false;
            bool bMarkierungEntfernen = false;
            int iAnzArtiWeg = 0;
            int iMengeWeg = 0;
            int iMengeIst = 0;
            AI_Artikel artikel = null;
            int[] vKorrektur = null;
            bool bNurOffene = true;
            int[] vOffen = null;
            int[] vOffenUml = null;
            try
            {
                do
                {
                    strPosStatus = this.m_RUESTPOS.GetStr("STATUS");
                    // A row is handled as counted when it is STATPOS_ERLEDIGT or when the caller
                    // asked for open rows to be booked as they stand.
                    if ((strPosStatus == STATPOS_ERLEDIGT) | bOffeneAlsNichtGefunden)
                    {
                        bNurOffene = false;
                        int iIst = this.m_RUESTPOS.GetInt("MENGE_IST");
                        iMengeIst += iIst;
                        int iSoll = this.m_RUESTPOS.GetInt("MENGE_SOLL");
                        // Only a difference between IST and SOLL touches WV_KOPF, WV_POS and the
                        // row status; a row with IST equal to SOLL is left exactly as it is.
                        if (iIst != iSoll)
                        {
                            if (this.m_WV_KOPF == null)
                            {
                                this.m_WV_KOPF = new DBDatei("WV_KOPF");
                            }
                            this.m_WV_KOPF.select("WV_KOPF");
                            if (this.m_WV_KOPF.HISSeek(strIArtNr + strVerschiNr) == 0)
                            {
                                bWvGeaendert = true;
                                string strWvArt = this.m_RUESTPOS.GetTrim("WVART");
                                if (this.m_WV_POS == null)
                                {
                                    this.m_WV_POS = new DBDatei("WV_POS");
                                }
                                this.m_WV_POS.select("WV_POS");
                                string strFormat = string.Format("{{0:D0{0}}}", this.m_WV_POS.GetFeldLen("GROESSE"));
                                // The WV_POS row of the same movement and size must exist and be
                                // lockable, otherwise booking throws, with groups handled before
                                // already written.
                                if ((this.m_WV_POS.HISSeek(strIArtNr + strVerschiNr + string.Format(strFormat, this.m_RUESTPOS.GetInt("GROESSE"))) != 0) || !this.m_WV_POS.HISLock())
                                {
                                    throw new ApplicationException(DBCode.DBGetText(0x1a, 2, 15));
                                }
                                // Shortfall handling follows the row's WVART: for ArtAnforder,
                                // ArtAutoAnf and ArtKassAnf the WV_POS MENGE_SOLL is lowered to
                                // the count; for other types MENGE_IST is set, and for ArtAutoUml,
                                // ArtUmlager and ArtKassUml the missing amount goes into
                                // vKorrektur. Example: SOLL 5, IST 3 on a transfer in size 2 adds
                                // 2 to vKorrektur[1]. An over-count changes no WV_POS field but
                                // still marks the movement as changed.
                                if (iIst < iSoll)
                                {
                                    bFertig = false;
                                    if ((strWvArt == AI_Umlager.ArtAnforder) || ((strWvArt == AI_Umlager.ArtAutoAnf) || (strWvArt == AI_Umlager.ArtKassAnf)))
                                    {
                                        this.m_WV_POS.Put("MENGE_SOLL", iIst);
                                        this.m_WV_POS.flush();
                                    }
                                    else
                                    {
                                        this.m_WV_POS.Put("MENGE_IST", iIst);
                                        if ((strWvArt == AI_Umlager.ArtAutoUml) || ((strWvArt == AI_Umlager.ArtUmlager) || (strWvArt == AI_Umlager.ArtKassUml)))
                                        {
                                            int iGroesse = this.m_WV_POS.GetInt("GROESSE");
                                            if (iGroesse > 0)
                                            {
                                                if (vKorrektur == null)
                                                {
                                                    vKorrektur = new int[AI_Einstellungen.MaxGroesse];
                                                }
                                                // Sizes beyond AI_Einstellungen.MaxGroesse are
                                                // skipped rather than indexed; the same bound
                                                // protects vOffen and vOffenUml below.
                                                if ((iGroesse - 1) < vKorrektur.Length)
                                                {
                                                    vKorrektur[iGroesse - 1] += iSoll - iIst;
                                                }
                                            }
                                        }
                                    }
                                }
                                this.m_WV_POS.unlock();
                            }
                            // The row is set to done only if it was not already and its lock
                            // succeeds; a failed lock leaves the status as it was without an
                            // error.
                            if ((strPosStatus != STATPOS_ERLEDIGT) && this.m_RUESTPOS.HISLock())
                            {
                                this.m_RUESTPOS.Put("STATUS", STATPOS_ERLEDIGT);
                                this.m_RUESTPOS.unlock();
                            }
                        }
                        this.m_RUESTPOS.HISSkip();
                    }
                    else
                    {
                        // Open row: its missing amount SOLL minus IST is recorded per size in
                        // vOffen, and for types other than the three request types also in
                        // vOffenUml, before the row is deleted. Example: SOLL 4, IST 1 in size 3
                        // adds 3 to vOffen[2].
                        if (!bOffeneAlsNichtGefunden)
                        {
                            int iIst = this.m_RUESTPOS.GetInt("MENGE_IST");
                            int iSoll = this.m_RUESTPOS.GetInt("MENGE_SOLL");
                            int iGroesse = this.m_RUESTPOS.GetInt("GROESSE");
                            string strWvArt = this.m_RUESTPOS.GetTrim("WVART");
                            if (iGroesse > 0)
                            {
                                if (vOffen == null)
                                {
                                    vOffen = new int[AI_Einstellungen.MaxGroesse];
                                }
                                if ((iGroesse - 1) < vOffen.Length)
                                {
                                    vOffen[iGroesse - 1] += iSoll - iIst;
                                }
                                if ((strWvArt != AI_Umlager.ArtAnforder) && (strWvArt != AI_Umlager.ArtAutoAnf) && (strWvArt != AI_Umlager.ArtKassAnf))
                                {
                                    if (vOffenUml == null)
                                    {
                                        vOffenUml = new int[AI_Einstellungen.MaxGroesse];
                                    }
                                    if ((iGroesse - 1) < vOffenUml.Length)
                                    {
                                        vOffenUml[iGroesse - 1] += iSoll - iIst;
                                    }
                                }
                            }
                        }
                        // Clearing the WV_KOPF marking is planned only while the movement record
                        // exists; whether it happens is decided at the end of the group.
                        bMarkierungEntfernen = true;
                        if (this.m_WV_KOPF == null)
                        {
                            this.m_WV_KOPF = new DBDatei("WV_KOPF");
                        }
                        this.m_WV_KOPF.select("WV_KOPF");
                        if (this.m_WV_KOPF.HISSeek(strIArtNr + strVerschiNr) != 0)
                        {
                            bMarkierungEntfernen = false;
                        }
                        // The full SOLL of each removed row is later taken off the header
                        // MENGE_GES.
                        iMengeWeg += this.m_RUESTPOS.GetInt("MENGE_SOLL");
                        // The successor's record number is fetched first, then the cursor returns
                        // to the row, deletes it and jumps to the successor, so the walk continues
                        // after the deleted row. When the skip fails, recNoNext stays 0 and the
                        // cursor stays on the deleted row.
                        int recNo = this.m_RUESTPOS.recNo();
                        int recNoNext = 0;
                        if (this.m_RUESTPOS.HISSkip() == 0)
                        {
                            recNoNext = this.m_RUESTPOS.recNo();
                        }
                        this.m_RUESTPOS.go(recNo);
                        if (this.m_RUESTPOS.HISLock())
                        {
                            this.m_RUESTPOS.LoeschSatz();
                            this.m_RUESTPOS.unlock();
                        }
                        if (recNoNext > 0)
                        {
                            this.m_RUESTPOS.go(recNoNext);
                        }
                        // Counts one article for ANZ_ARTI when the removed row was the last one of
                        // its article in this order.
                        if (((recNoNext == 0) || this.m_RUESTPOS.eof()) || ((this.m_RUESTPOS.GetInt("ID") != id) || (strIArtNr != this.m_RUESTPOS.GetStr("IARTNR"))))
                        {
                            iAnzArtiWeg++;
                        }
                    }
                    // Group end: the next row belongs to another order, article or movement
                    // number, or the file ended. The group's results are now applied to WV_KOPF,
                    // WV_POS and stock before the next group starts.
                    if ((this.m_RUESTPOS.eof() || (this.m_RUESTPOS.GetInt("ID") != id)) || ((strIArtNr != this.m_RUESTPOS.GetStr("IARTNR")) || (strVerschiNr != this.m_RUESTPOS.GetStr("VERSCHI_NR"))))
                    {
                        // Group with counted rows and recorded open amounts: the open part is
                        // split off. vOffenUml first lowers the stock at the movement's ANFIL, the
                        // open amounts are then taken off WV_POS, and erzeugeWarenverschiebung
                        // creates a movement from VONFIL to ANFIL for vOffen; any exception from
                        // that call is caught and ignored so booking goes on.
                        if (!bNurOffene && (vOffen != null))
                        {
                            bMarkierungEntfernen = false;
                            if (this.m_WV_KOPF == null)
                            {
                                this.m_WV_KOPF = new DBDatei("WV_KOPF");
                            }
                            this.m_WV_KOPF.select("WV_KOPF");
                            if (this.m_WV_KOPF.HISSeek(strIArtNr + strVerschiNr) == 0)
                            {
                                this.m_WV_KOPF.GetStr("VONFIL");
                                string strAnFil = this.m_WV_KOPF.GetStr("ANFIL");
                                string strArt = this.m_WV_KOPF.GetTrim("ART");
                                if (vOffenUml != null)
                                {
                                    if (artikel == null)
                                    {
                                        artikel = new AI_Artikel();
                                    }
                                    if (!artikel.IstPersistent() || (artikel.getIArtNr() != strIArtNr))
                                    {
                                        if (!artikel.loadWithIArtNr(strIArtNr))
                                        {
                                            throw new ApplicationException(DBCode.DBGetText(0x1a, 3, 2));
                                        }
                                    }
                                    // getBestAll gives the current per-size stock at ANFIL;
                                    // subtracting vOffenUml and passing the result to
                                    // korrigiereBestand lowers the stock by the open transfer
                                    // amounts. Example: stock 10 in size 1 with 2 open gives 8.
                                    string standortLager = strAnFil;
                                    int[] vBestand = artikel.getBestAll(standortLager);
                                    for (int index = 0; index < vBestand.Length; index++)
                                    {
                                        vBestand[index] -= vOffenUml[index];
                                    }
                                    // The correction text is split at the GRUND width of BKORRPRT:
                                    // with width 30 and a 45-character text, the first 30
                                    // characters go into GRUND and the last 15 are passed as the
                                    // rest.
                                    string strText = AI_Einstellungen.StockMngBestKorrTxt;
                                    string strGrund;
                                    string strRest;
                                    int iLenGrund = DBCode.DBGetFeldLen("BKORRPRT", "GRUND");
                                    if (strText.Length <= iLenGrund)
                                    {
                                        strGrund = strText;
                                        strRest = string.Empty;
                                    }
                                    else
                                    {
                                        strGrund = strText.Substring(0, iLenGrund);
                                        strRest = strText.Substring(iLenGrund);
                                    }
                                    artikel.korrigiereBestand(standortLager, vBestand, strGrund, strRest);
                                }
                                if (this.m_WV_POS == null)
                                {
                                    this.m_WV_POS = new DBDatei("WV_POS");
                                }
                                this.m_WV_POS.select("WV_POS");
                                string strFormatGr = string.Format("{{0:D0{0}}}", this.m_WV_POS.GetFeldLen("GROESSE"));
                                // vOffen is indexed by size minus one, so index + 1 rebuilds the
                                // size key. The new quantity is MENGE_SOLL minus the open amount
                                // (SOLL 6, open 2 gives 4) and goes to MENGE_SOLL for request
                                // types and MENGE_IST for others, chosen by the ART of the WV_KOPF
                                // record rather than the row's WVART.
                                for (int index = 0; index < vOffen.Length; index++)
                                {
                                    if ((vOffen[index] > 0) && (this.m_WV_POS.HISSeek(strIArtNr + strVerschiNr + string.Format(strFormatGr, index + 1)) == 0) && this.m_WV_POS.HISLock())
                                    {
                                        int iMengeNeu = this.m_WV_POS.GetInt("MENGE_SOLL") - vOffen[index];
                                        if ((strArt == AI_Umlager.ArtAnforder) || ((strArt == AI_Umlager.ArtAutoAnf) || (strArt == AI_Umlager.ArtKassAnf)))
                                        {
                                            this.m_WV_POS.Put("MENGE_SOLL", iMengeNeu);
                                        }
                                        else
                                        {
                                            this.m_WV_POS.Put("MENGE_IST", iMengeNeu);
                                        }
                                        this.m_WV_POS.unlock();
                                    }
                                }
                                this.m_WV_POS.flush();
                                using (AI_Umlager umlager = new AI_Umlager())
                                {
                                    try
                                    {
                                        string strNeueVerschiNr;
                                        umlager.erzeugeWarenverschiebung(strIArtNr, this.m_WV_KOPF.GetInt("VONFIL"), this.m_WV_KOPF.GetInt("ANFIL"), vOffen, this.m_WV_KOPF.GetTrim("ART"), true, out strNeueVerschiNr, true);
                                    }
                                    catch (Exception)
                                    {
                                    }
                                }
                            }
                        }
                        // A group that changed WV_POS stamps WV_KOPF: LIEF_DRUCK is cleared when
                        // nothing at all was counted in the group, LASTUSER is set, and vKorrektur
                        // lowers the ANFIL stock by the counted shortfall of transfer types. Both
                        // flags are reset here, so the marking is kept.
                        if (bWvGeaendert)
                        {
                            bWvGeaendert = false;
                            bMarkierungEntfernen = false;
                            if (this.m_WV_KOPF.HISLock())
                            {
                                if (iMengeIst == 0)
                                {
                                    this.m_WV_KOPF.Put("LIEF_DRUCK", false);
                                }
                                string strFormatUser = string.Format("{{0:D0{0}}}", this.m_WV_KOPF.GetFeldLen("LASTUSER"));
                                this.m_WV_KOPF.Put("LASTUSER", string.Format(strFormatUser, ((USR_User) USR_HisMandant.Exemplar()).GetId()));
                                this.m_WV_KOPF.unlock();
                            }
                            iMengeIst = 0;
                            if (vKorrektur != null)
                            {
                                if (artikel == null)
                                {
                                    artikel = new AI_Artikel();
                                }
                                if (!artikel.IstPersistent() || (artikel.getIArtNr() != strIArtNr))
                                {
                                    if (!artikel.loadWithIArtNr(strIArtNr))
                                    {
                                        throw new ApplicationException(DBCode.DBGetText(0x1a, 3, 2));
                                    }
                                }
                                string standortLager = this.m_WV_KOPF.GetStr("ANFIL");
                                int[] vBestand = artikel.getBestAll(standortLager);
                                for (int i = 0; i < vBestand.Length; i++)
                                {
                                    vBestand[i] -= vKorrektur[i];
                                }
                                string strText = AI_Einstellungen.StockMngBestKorrTxt;
                                string strGrund;
                                string strRest;
                                int iLenGrund = DBCode.DBGetFeldLen("BKORRPRT", "GRUND");
                                if (strText.Length <= iLenGrund)
                                {
                                    strGrund = strText;
                                    strRest = string.Empty;
                                }
                                else
                                {
                                    strGrund = strText.Substring(0, iLenGrund);
                                    strRest = strText.Substring(iLenGrund);
                                }
                                artikel.korrigiereBestand(standortLager, vBestand, strGrund, strRest);
                                vKorrektur = null;
                            }
                        }
                        else if (bMarkierungEntfernen)
                        {
                            // Reached for groups that changed no WV_POS row but removed at least
                            // one row of an existing movement, such as groups of only open rows;
                            // the WV_KOPF cursor is still on that movement, and clearing RUEST_ID
                            // and a zero LIEF_STATI lets createRuestAuftrag pick it up again.
                            bMarkierungEntfernen = false;
                            this.entferneMarkierung();
                        }
                        // The next group's keys come from the row the cursor is now on, and the
                        // per-group accumulators are reset; vKorrektur was already cleared where
                        // it was used.
                        if (!this.m_RUESTPOS.eof() && (this.m_RUESTPOS.GetInt("ID") == id))
                        {
                            strIArtNr = this.m_RUESTPOS.GetStr("IARTNR");
                            strVerschiNr = this.m_RUESTPOS.GetStr("VERSCHI_NR");
                        }
                        bNurOffene = true;
                        iMengeIst = 0;
                        vOffen = null;
                        vOffenUml = null;
                    }
                }
                while (!this.m_RUESTPOS.eof() && (this.m_RUESTPOS.GetInt("ID") == id));
            }
            finally
            {
                if (artikel != null)
                {
                    ((MDL_WrapperBase) artikel).Dispose();
                }
            }
            // Header totals drop by what was removed, MENGEOFFEN becomes 0 since nothing is left
            // to pick, FERTIG records whether no counted shortfall was found, and STATKOPF_GEBUCHT
            // is written last.
            if (iAnzArtiWeg > 0)
            {
                this.setAnzArti(this.getAnzArti() - iAnzArtiWeg);
            }
            if (iMengeWeg > 0)
            {
                this.setMengeGes(this.getMengeGes() - iMengeWeg);
            }
            this.setMengeOffen(0);
            this.setFertig(bFertig);
            this.setLastUser();
            this.setStatus(STATKOPF_GEBUCHT);
            return true;
        }

        /// <summary>
        /// Resets the order to unpicked: every position gets IST 0 and STATPOS_OFFEN, the header
        /// STATUS becomes STATKOPF_OFFEN and MENGEOFFEN goes back to MENGE_GES, while FERTIG is
        /// left alone. A failed record lock returns false with earlier rows already reset. The
        /// writes bypass the cache, so m_strStatus and m_iMengeOffen keep their old values until
        /// read with bRefresh.
        /// </summary>
        public bool storniere()
        {
            if (!this.istPersistent())
            {
                return false;
            }
            if (this.seekRUESTPOS() == 0)
            {
                int id = this.getId();
                do
                {
                    if (!this.m_RUESTPOS.HISLock())
                    {
                        return false;
                    }
                    this.m_RUESTPOS.Put("MENGE_IST", 0);
                    this.m_RUESTPOS.Put("STATUS", STATPOS_OFFEN);
                    this.m_RUESTPOS.unlock();
                    this.m_RUESTPOS.HISSkip();
                }
                while (!this.m_RUESTPOS.eof() && (id == this.m_RUESTPOS.GetInt("ID")));
            }
            // The seek is forced so the header row is found again by ID before writing; an order
            // whose header cannot be found still returns true.
            if (this.seekIt(true) == 0)
            {
                if (!this.m_RUESTKOP.HISLock())
                {
                    return false;
                }
                this.m_RUESTKOP.Put("STATUS", STATKOPF_OFFEN);
                this.m_RUESTKOP.Put("MENGEOFFEN", this.m_RUESTKOP.GetInt("MENGE_GES"));
                this.m_RUESTKOP.unlock();
            }
            this.setLastUser();
            return true;
        }

        public int druckeLieferscheine(string strLayout, string strDrucker, string strFormat)
        {
            return this.druckeLieferscheine(strLayout, strDrucker, strFormat, true);
        }

        /// <summary>
        /// Prints delivery notes for a booked order, one per IARTNR/VERSCHI_NR group with a counted
        /// quantity, and returns how many were printed; any status other than STATKOPF_GEBUCHT
        /// throws. When AI_Einstellungen.LiefNummerTyp is 2 a print lock on the order's LAGER is
        /// taken first, and if that fails the result of werSperrtLiefDru is returned negated, e.g.
        /// -17 for 17.
        /// </summary>
        public int druckeLieferscheine(string strLayout, string strDrucker, string strFormat, bool bSofort)
        {
            if (!this.istPersistent() || (this.getStatus(true) != STATKOPF_GEBUCHT))
            {
                throw new ApplicationException(DBCode.DBGetText(0x1a, 2, 0x10));
            }
            AI_Umlager umlager = null;
            try
            {
                if (AI_Einstellungen.LiefNummerTyp == 2)
                {
                    umlager = new AI_Umlager();
                    // The print lock is keyed on LAGER, so it also blocks printing of other orders
                    // with the same LAGER.
                    if (!umlager.sperreLiefDru(this.getLager()))
                    {
                        return (umlager.werSperrtLiefDru(this.getLager()) * -1);
                    }
                }
                // With no positions the order is set to STATKOPF_GEDRUCKT at once and 0 is
                // returned; the empty key seeks on the ID alone in the RUESTWVP index.
                if (this.seekRUESTPOS("", "RUESTWVP") != 0)
                {
                    this.setStatus(STATKOPF_GEDRUCKT);
                    this.setLastUser();
                    return 0;
                }
                int id = this.getId();
                int iMengeIst = 0;
                string strIArtNr = this.m_RUESTPOS.GetStr("IARTNR");
                string strVerschiNr = this.m_RUESTPOS.GetStr("VERSCHI_NR");
                ArrayList listDrucken = new ArrayList();
                ArrayList listLeer = new ArrayList();
                // Sums MENGE_IST per group; at each group end the key IARTNR + VERSCHI_NR goes to
                // listDrucken when anything was counted, else to listLeer. For printed groups the
                // marking is cleared with bMitID false, so RUEST_ID still points at this order
                // while printing runs.
                while (!this.m_RUESTPOS.eof() && (this.m_RUESTPOS.GetInt("ID") == id))
                {
                    iMengeIst += this.m_RUESTPOS.GetInt("MENGE_IST");
                    this.m_RUESTPOS.HISSkip();
                    if (this.m_RUESTPOS.eof() || (this.m_RUESTPOS.GetInt("ID") != id) || (this.m_RUESTPOS.GetStr("IARTNR") != strIArtNr) || (this.m_RUESTPOS.GetStr("VERSCHI_NR") != strVerschiNr))
                    {
                        string strKey = strIArtNr + strVerschiNr;
                        if (iMengeIst > 0)
                        {
                            listDrucken.Add(strKey);
                            iMengeIst = 0;
                            this.entferneMarkierung(strIArtNr, strVerschiNr, false);
                        }
                        else
                        {
                            listLeer.Add(strKey);
                        }
                        if (!this.m_RUESTPOS.eof() && (this.m_RUESTPOS.GetInt("ID") == id))
                        {
                            strIArtNr = this.m_RUESTPOS.GetStr("IARTNR");
                            strVerschiNr = this.m_RUESTPOS.GetStr("VERSCHI_NR");
                        }
                    }
                }
                if (listDrucken.Count > 0)
                {
                    string[] vStrVerschiebungen = new string[listDrucken.Count];
                    for (int i = 0; i < listDrucken.Count; i++)
                    {
                        vStrVerschiebungen[i] = (string) listDrucken[i];
                    }
                    // All delivery notes are printed in one call with the collected WV_KOPF keys,
                    // bSofort passed as 1 or 0; a false result throws before any RUEST_ID is
                    // cleared.
                    if (!AI_Umlager.druckeLieferscheine(strLayout, strDrucker, strFormat, vStrVerschiebungen, "Ruest", true, bSofort ? 1 : 0))
                    {
                        throw new ApplicationException(DBCode.DBGetText(0x1a, 2, 0x11));
                    }
                }
                // After printing, RUEST_ID is blanked on each printed movement, and empty groups
                // get the full marking removal; Substring(6) expects the IARTNR part of the key to
                // be six characters wide.
                for (int i = 0; i < listDrucken.Count; i++)
                {
                    this.entferneID((string) listDrucken[i]);
                }
                for (int index = 0; index < listLeer.Count; index++)
                {
                    string strKey = (string) listLeer[index];
                    this.entferneMarkierung(strKey.Substring(0, 6), strKey.Substring(6));
                }
                this.setStatus(STATKOPF_GEDRUCKT);
                this.setLastUser();
                return listDrucken.Count;
            }
            finally
            {
                // The print lock is released and the helper disposed on every way out, including
                // the early returns and exceptions.
                if (umlager != null)
                {
                    umlager.entsperreLiefDru();
                    ((MDL_WrapperBase) umlager).Dispose();
                }
            }
        }

        /// <summary>
        /// Creates the header row with a new ID and writes every cached value that was set
        /// beforehand; LASTUSER, ERFDAT and ERFZEIT are always filled from the current user and
        /// clock. Returns the new ID, 0 when the file cannot be opened or the append fails, and -1
        /// when the RUESTKOP counter is not valid.
        /// </summary>
        public int insert()
        {
            if (this.m_RUESTKOP == null)
            {
                this.m_RUESTKOP = new DBDatei("RUESTKOP");
            }
            if (!this.m_RUESTKOP.isValid())
            {
                this.m_RUESTKOP.OpenDatei("RUESTKOP");
            }
            if (!this.m_RUESTKOP.isValid())
            {
                return 0;
            }
            this.m_RUESTKOP.select("RUESTKOP");
            // SetAutoAZ is switched off for the whole insert and its previous value restored in
            // finally, on every path.
            bool bAutoAZ = this.m_RUESTKOP.SetAutoAZ(false);
            try
            {
                // UnLockZaehler runs only after the new row has been appended and its ID written,
                // so the ID is chosen and stored before the counter is released; the early -1
                // return inside the using skips that call.
                using (AI_Zaehler zaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.RUESTKOP, true))
                {
                    if (!zaehler.istGueltig())
                    {
                        return -1;
                    }
                    this.m_iId = this.getNextID(zaehler);
                    if (this.m_iId > 0)
                    {
                        // The row added by NeuAppend is written without a HISLock and released
                        // with a single unlock at the end, the same pattern createRuestAuftrag
                        // uses for RUESTPOS rows.
                        if (this.m_RUESTKOP.NeuAppend() != 0)
                        {
                            this.m_iId = 0;
                        }
                        else
                        {
                            string strFormat = string.Format("{{0:D0{0}}}", this.m_RUESTKOP.GetFeldLen("ID"));
                            // The ID is flushed and stored in the counter right after it is
                            // written, before the other fields.
                            this.m_RUESTKOP.Put("ID", string.Format(strFormat, this.m_iId));
                            this.m_RUESTKOP.flush();
                            zaehler.PutZaehler(this.m_iId);
                            this.m_bIstPersistent = true;
                            if (this.m_strLager != null)
                            {
                                this.m_RUESTKOP.Put("LAGER", this.m_strLager);
                            }
                            if (this.m_strFiliale != null)
                            {
                                this.m_RUESTKOP.Put("FILIALE", this.m_strFiliale);
                            }
                            if (this.m_strEtage != null)
                            {
                                this.m_RUESTKOP.Put("ETAGE", this.m_strEtage);
                            }
                            if (this.m_strStation != null)
                            {
                                this.m_RUESTKOP.Put("STATION", this.m_strStation);
                            }
                            if (this.m_strStatus != null)
                            {
                                this.m_RUESTKOP.Put("STATUS", this.m_strStatus);
                            }
                            if (this.m_strFertig != null)
                            {
                                this.m_RUESTKOP.Put("FERTIG", this.m_strFertig);
                            }
                            if (this.m_iAnzArti >= 0)
                            {
                                this.m_RUESTKOP.Put("ANZ_ARTI", this.m_iAnzArti);
                            }
                            if (this.m_iMengeGes >= 0)
                            {
                                this.m_RUESTKOP.Put("MENGE_GES", this.m_iMengeGes);
                            }
                            if (this.m_iMengeOffen >= 0)
                            {
                                this.m_RUESTKOP.Put("MENGEOFFEN", this.m_iMengeOffen);
                            }
                            int iUser = ((USR_User) USR_HisMandant.Exemplar()).GetId();
                            if (iUser >= 0)
                            {
                                strFormat = string.Format("{{0:D0{0}}}", this.m_RUESTKOP.GetFeldLen("LASTUSER"));
                                this.m_RUESTKOP.Put("LASTUSER", string.Format(strFormat, iUser));
                            }
                            // ERFDAT gets today's date and ERFZEIT the time as HHmmss text, e.g.
                            // 9:05:03 becomes "090503".
                            DateTime jetzt = DateTime.Now;
                            this.m_RUESTKOP.PutDatum("ERFDAT", jetzt.Day, jetzt.Month, jetzt.Year);
                            string strZeit = string.Format("{0:D02}{1:D02}{2:D02}", jetzt.Hour, jetzt.Minute, jetzt.Second);
                            this.m_RUESTKOP.Put("ERFZEIT", strZeit);
                            this.m_RUESTKOP.unlock();
                        }
                    }
                    zaehler.UnLockZaehler();
                }
            }
            finally
            {
                this.m_RUESTKOP.SetAutoAZ(bAutoAZ);
            }
            return this.m_iId;
        }

        /// <summary>
        /// Deletes the positions first and the header only if that succeeded; getId(true) re-reads
        /// the header, so a missing order returns false. Removing each position also clears the
        /// marking of its movement, and on success the instance is reset to its not-loaded values.
        /// </summary>
        public bool loesche()
        {
            int id = this.getId(true);
            if (id <= 0)
            {
                return false;
            }
            bool bOk = false;
            if (this.loescheRuestPositionen() != 0)
            {
                bOk = false;
            }
            else
            {
                bOk = true;
                this.m_RUESTKOP.select(this.m_strNameRUESTKOP);
                string strFormat = string.Format("{{0:D0{0}}}", this.m_RUESTKOP.GetFeldLen("ID"));
                if (this.m_RUESTKOP.HISHartSeek(string.Format(strFormat, id)) == 0)
                {
                    if (this.m_RUESTKOP.HISLock())
                    {
                        // The header is deleted under a record lock; if the lock fails the
                        // positions are already gone, the header stays, and false is returned.
                        this.m_RUESTKOP.LoeschSatz();
                        this.m_RUESTKOP.unlock();
                    }
                    else
                    {
                        bOk = false;
                    }
                }
            }
            if (bOk)
            {
                this.reset();
            }
            return bOk;
        }

        /// <summary>
        /// Single source and target: builds a new order and returns its ID, 0 when nothing matched,
        /// -1 on a file or insert failure, and -2 for an empty source or target.
        /// </summary>
        public static int createRuestAuftrag(string strLager, string strZielFil, AI_Filter filter, string[] vStrArten)
        {
            return createRuestAuftrag(strLager, strZielFil, filter, vStrArten, 0);
        }

        /// <summary>
        /// All targets go into one order: the first target creates it and later ones append to it
        /// via iID. If the first target yields nothing, the first later target that creates an
        /// order becomes the one the rest append to. Example: targets A, B, C where A finds
        /// nothing, B creates order 42 and C appends to 42; the result is 42.
        /// </summary>
        public static int createRuestAuftrag(string strLager, string[] vStrZielFil, AI_Filter filter, string[] vStrArten)
        {
            if ((vStrZielFil == null) || (vStrZielFil.Length == 0))
            {
                return -2;
            }
            int iId = createRuestAuftrag(strLager, vStrZielFil[0], filter, vStrArten, 0);
            if (vStrZielFil.Length == 1)
            {
                return iId;
            }
            for (int i = 1; i < vStrZielFil.Length; i++)
            {
                int iNeu = createRuestAuftrag(strLager, vStrZielFil[i], filter, vStrArten, iId);
                if ((iId <= 0) && (iNeu > 0))
                {
                    iId = iNeu;
                }
            }
            return iId;
        }

        public static int createRuestAuftrag(string strLagerOrtFil, string[] vStrLager, string strZielFil, AI_Filter filter, string[] vStrArten)
        {
            string[] vStrZielFil = new string[1];
            vStrZielFil[0] = strZielFil;
            return createRuestAuftrag(strLagerOrtFil, vStrLager, vStrZielFil, filter, vStrArten);
        }

        /// <summary>
        /// Several source locations and targets go into one order, after which its LAGER is
        /// overwritten with strLagerOrtFil. The pair (vStrLager[0], vStrZielFil[0]) runs first; the
        /// loop then starts at target 1 for the first source and at target 0 for every further
        /// source, so each pair is visited once.
        /// </summary>
        public static int createRuestAuftrag(string strLagerOrtFil, string[] vStrLager, string[] vStrZielFil, AI_Filter filter, string[] vStrArten)
        {
            if ((strLagerOrtFil == null) || (strLagerOrtFil == string.Empty))
            {
                return -2;
            }
            if ((vStrLager == null) || (vStrLager.Length == 0))
            {
                return -2;
            }
            int iId = createRuestAuftrag(vStrLager[0], vStrZielFil[0], filter, vStrArten, 0);
            if ((vStrLager.Length == 1) && (vStrZielFil.Length == 1))
            {
                // One source and one target: the order only gets LAGER set to strLagerOrtFil and
                // is returned.
                using (AI_UmlRuest ruest = new AI_UmlRuest(iId))
                {
                    ruest.setLager(strLagerOrtFil);
                }
                return iId;
            }
            int iZiel = 1;
            for (int iLager = 0; iLager < vStrLager.Length; iLager++)
            {
                for (; iZiel < vStrZielFil.Length; iZiel++)
                {
                    int iNeu = createRuestAuftrag(vStrLager[iLager], vStrZielFil[iZiel], filter, vStrArten, iId);
                    if ((iId <= 0) && (iNeu > 0))
                    {
                        iId = iNeu;
                    }
                }
                iZiel = 0;
            }
            if (iId > 0)
            {
                using (AI_UmlRuest ruest = new AI_UmlRuest(iId))
                {
                    ruest.setLager(strLagerOrtFil);
                    // Appending sets FILIALE to zeros, so with a single target the real target is
                    // written back here.
                    if ((vStrZielFil.Length == 1) && (iId > 0))
                    {
                        ruest.setFiliale(vStrZielFil[0]);
                    }
                }
            }
            return iId;
        }

        /// <summary>
        /// Collects the WV_KOPF movements of one VONFIL/ANFIL pair that are not yet on an order and
        /// turns their WV_POS quantities into RUESTPOS rows, appending to order iID when it is
        /// above 0. Only empty strings are refused at the start; strLager and strZielFil then go
        /// through Convert.ToInt32, which throws FormatException for non-numeric text.
        /// </summary>
        private static int createRuestAuftrag(string strLager, string strZielFil, AI_Filter filter, string[] vStrArten, int iID)
        {
            if ((strLager == string.Empty) || (strZielFil == string.Empty))
            {
                return -2;
            }
            AI_UmlRuest ruest = null;
            AI_Artikel artikel = null;
            string[] vGroeBez = null;
            DBDatei wvKopf = null;
            DBDatei wvPos = null;
            DBDatei ruestPos = null;
            try
            {
                wvKopf = new DBDatei("WV_KOPF");
                if (!wvKopf.isValid())
                {
                    return -1;
                }
                // The WV_LSFIL index is entered with a blank LIEF_STATI followed by source and
                // target, so only movements whose LIEF_STATI is still blank are found; the loop
                // leaves as soon as LIEF_STATI is set or VONFIL or ANFIL differ.
                wvKopf.select("WV_LSFIL");
                string strLiefStatiLeer = new string(' ', wvKopf.GetFeldLen("LIEF_STATI"));
                int iVonFil = Convert.ToInt32(strLager);
                int iAnFil = Convert.ToInt32(strZielFil);
                if (wvKopf.HISSeek(strLiefStatiLeer + strLager + strZielFil) != 0)
                {
                    return 0;
                }
                int iRuestId = (iID > 0) ? iID : 0;
                int iAnzArti = 0;
                int iMengeGes = 0;
                string strRuestId = "";
                // Appending to an existing order overwrites its FILIALE with zeros and starts from
                // its existing ANZ_ARTI and MENGE_GES; getUnFertigePositionen and the static
                // aktualisierePosition look up ANFIL on WV_KOPF for such orders.
                if (iRuestId > 0)
                {
                    ruest = new AI_UmlRuest();
                    if (!ruest.load(iRuestId))
                    {
                        return -1;
                    }
                    string strFormat = string.Format("{{0:D0{0}}}", DBCode.DBGetFeldLen("RUESTKOP", "FILIALE"));
                    ruest.setFiliale(string.Format(strFormat, 0));
                    strFormat = string.Format("{{0:D0{0}}}", DBCode.DBGetFeldLen("RUESTPOS", "ID"));
                    strRuestId = string.Format(strFormat, iRuestId);
                    iAnzArti = ruest.getAnzArti();
                    iMengeGes = ruest.getMengeGes();
                }
                do
                {
                    if ((wvKopf.GetTrim("LIEF_STATI") != string.Empty) || (wvKopf.GetInt("VONFIL") != iVonFil) || (wvKopf.GetInt("ANFIL") != iAnFil))
                    {
                        break;
                    }
                    bool bUebernehmen = false;
                    string strArt = null;
                    // A movement is taken when it is not StatStorn, has LIEF_DRUCK set, its ART is
                    // in vStrArten, request types additionally only while their STATUS is
                    // StatOffen, and the optional filter accepts the article.
                    if ((wvKopf.GetStr("STATUS") != AI_Umlager.StatStorn) && wvKopf.GetBool("LIEF_DRUCK"))
                    {
                        strArt = wvKopf.GetTrim("ART");
                        if (findArt(strArt, vStrArten))
                        {
                            if (((strArt != AI_Umlager.ArtAnforder) && (strArt != AI_Umlager.ArtAutoAnf) && (strArt != AI_Umlager.ArtKassAnf)) || (wvKopf.GetStr("STATUS") == AI_Umlager.StatOffen))
                            {
                                if (filter == null)
                                {
                                    bUebernehmen = true;
                                }
                                else if (filter.filterArtikel(wvKopf.GetStr("IARTNR")))
                                {
                                    bUebernehmen = true;
                                }
                            }
                        }
                    }
                    if (bUebernehmen)
                    {
                        if (wvPos == null)
                        {
                            wvPos = new DBDatei("WV_POS");
                            if (!wvPos.isValid())
                            {
                                return -1;
                            }
                            wvPos.select("WV_POS");
                        }
                        if (ruestPos == null)
                        {
                            ruestPos = new DBDatei("RUESTPOS");
                            if (!ruestPos.isValid())
                            {
                                return -1;
                            }
                            ruestPos.select("RUESTPOS");
                        }
                        if (artikel == null)
                        {
                            artikel = new AI_Artikel();
                        }
                        bool bArtikelOk = true;
                        string strIArtNr = wvKopf.GetStr("IARTNR");
                        string strVerschiNr = wvKopf.GetStr("VERSCHI_NR");
                        // The article is loaded only when IARTNR differs from the previous
                        // movement, and each successful load adds to iAnzArti, so consecutive
                        // movements of one article count once, and an article counts even if none
                        // of its sizes has a positive quantity.
                        if (!artikel.IstPersistent() || (artikel.getIArtNr() != strIArtNr))
                        {
                            bArtikelOk = artikel.loadWithIArtNr(strIArtNr);
                            if (bArtikelOk)
                            {
                                vGroeBez = artikel.getGroeBezAll();
                                iAnzArti++;
                            }
                        }
                        if (bArtikelOk)
                        {
                            int iMengeWv = 0;
                            // The seek result is not checked; the while condition compares IARTNR
                            // and VERSCHI_NR, which keeps the walk within this movement whatever
                            // the seek returned.
                            wvPos.HISSeek(strIArtNr + strVerschiNr);
                            while (!wvPos.eof() && ((strIArtNr == wvPos.GetStr("IARTNR")) && (strVerschiNr == wvPos.GetStr("VERSCHI_NR"))))
                            {
                                int iMenge = 0;
                                // Request types plan MENGE_SOLL, other types MENGE_IST; a zero or
                                // negative quantity produces no row.
                                if ((strArt == AI_Umlager.ArtAnforder) || (strArt == AI_Umlager.ArtAutoAnf) || (strArt == AI_Umlager.ArtKassAnf))
                                {
                                    iMenge = wvPos.GetInt("MENGE_SOLL");
                                }
                                else
                                {
                                    iMenge = wvPos.GetInt("MENGE_IST");
                                }
                                if (iMenge > 0)
                                {
                                    iMengeWv += iMenge;
                                    if (ruestPos.NeuAppend() != 0)
                                    {
                                        return -1;
                                    }
                                    string strLagrFil;
                                    string strLagrEtage;
                                    string strLagrGang;
                                    string strLagrRegal;
                                    string strLagrFach;
                                    // The header is inserted only when the first positive quantity
                                    // appears, after that row was appended, so a run without
                                    // quantities leaves no empty order; LAGER, FILIALE and STATION
                                    // then go through the setters.
                                    if (ruest == null)
                                    {
                                        ruest = new AI_UmlRuest();
                                        iRuestId = ruest.insert();
                                        if (iRuestId <= 0)
                                        {
                                            return -1;
                                        }
                                        ruest.setLager(strLager);
                                        ruest.setFiliale(strZielFil);
                                        using (AI_Einstellungen einstellungen = new AI_Einstellungen())
                                        {
                                            ruest.setStation(einstellungen.getStation());
                                        }
                                        // strRuestId is the order ID zero-padded to the RUESTPOS
                                        // ID width, the same text written to each row and to
                                        // LIEF_NR and RUEST_ID of the movement.
                                        strRuestId = string.Format(string.Format("{{0:D0{0}}}", ruestPos.GetFeldLen("ID")), iRuestId);
                                    }
                                    ruestPos.Put("ID", strRuestId);
                                    artikel.getLagerort(strLager, out strLagrFil, out strLagrEtage, out strLagrGang, out strLagrRegal, out strLagrFach);
                                    ruestPos.Put("LAGR_FIL", strLagrFil);
                                    ruestPos.Put("LAGR_ETAGE", strLagrEtage);
                                    ruestPos.Put("LAGR_GANG", strLagrGang);
                                    ruestPos.Put("LAGR_REGAL", strLagrRegal);
                                    ruestPos.Put("LAGR_FACH", strLagrFach);
                                    ruestPos.Put("IARTNR", strIArtNr);
                                    ruestPos.Put("VERSCHI_NR", strVerschiNr);
                                    ruestPos.Put("GROESSE", wvPos.GetStr("GROESSE"));
                                    ruestPos.Put("MENGE_SOLL", iMenge);
                                    ruestPos.Put("ARTIKEL_NR", artikel.getArtikel_Nr());
                                    // GROESSE counts from 1, so size n takes the description at
                                    // index n - 1 of the article's size list.
                                    ruestPos.Put("GROESS_BEZ", vGroeBez[wvPos.GetInt("GROESSE") - 1]);
                                    ruestPos.Put("WVART", strArt);
                                    // When AI_Einstellungen.LagerortErweitertVirtuell is set, the
                                    // source location is also stored on the row.
                                    if (AI_Einstellungen.LagerortErweitertVirtuell)
                                    {
                                        ruestPos.Put("LAGER", strLager);
                                    }
                                    ruestPos.unlock();
                                }
                                wvPos.HISSkip();
                            }
                            if (iMengeWv > 0)
                            {
                                iMengeGes += iMengeWv;
                                // Writing LIEF_STATI changes this record's WV_LSFIL key and takes
                                // it out of the blank range, so the next record is located first
                                // and jumped to afterwards. LIEF_STATI becomes a zero-padded 0,
                                // which entferneMarkierung recognises to undo the assignment, and
                                // LIEF_NR and RUEST_ID both get the order ID.
                                int recNo = wvKopf.recNo();
                                int recNoNext = 0;
                                if (wvKopf.HISSkip() == 0)
                                {
                                    recNoNext = wvKopf.recNo();
                                }
                                wvKopf.go(recNo);
                                if (wvKopf.HISLock())
                                {
                                    string strFormat = string.Format("{{0:D0{0}}}", wvKopf.GetFeldLen("LIEF_STATI"));
                                    wvKopf.Put("LIEF_STATI", string.Format(strFormat, 0));
                                    wvKopf.Put("LIEF_NR", strRuestId);
                                    wvKopf.Put("RUEST_ID", strRuestId);
                                    wvKopf.unlock();
                                }
                                if (recNoNext == 0)
                                {
                                    break;
                                }
                                if (recNoNext > 0)
                                {
                                    wvKopf.go(recNoNext);
                                    // continue jumps to the do-while condition, so the HISSkip
                                    // below does not move the cursor past the record just reached.
                                    continue;
                                }
                            }
                        }
                    }
                    wvKopf.HISSkip();
                }
                while (!wvKopf.eof());
                // Totals are written once at the end, and MENGEOFFEN starts equal to MENGE_GES;
                // for an appended order both include the earlier totals.
                if (iRuestId > 0)
                {
                    ruest.setAnzArti(iAnzArti);
                    ruest.setMengeGes(iMengeGes);
                    ruest.setMengeOffen(iMengeGes);
                }
                return iRuestId;
            }
            finally
            {
                // Every handle and helper opened here is disposed on each return path, including
                // the early -1 returns.
                if (ruest != null)
                {
                    ruest.Dispose();
                }
                if (artikel != null)
                {
                    ((MDL_WrapperBase) artikel).Dispose();
                }
                if (wvKopf != null)
                {
                    wvKopf.Dispose();
                }
                if (wvPos != null)
                {
                    wvPos.Dispose();
                }
                if (ruestPos != null)
                {
                    ruestPos.Dispose();
                }
            }
        }

        /// <summary>
        /// Exact match of strArt against the allowed ART codes; a null list allows nothing and null
        /// entries are skipped, while strArt itself must not be null because CompareTo is called on
        /// it.
        /// </summary>
        private static bool findArt(string strArt, string[] vStrArten)
        {
            if (vStrArten == null)
            {
                return false;
            }
            foreach (string strVergleich in vStrArten)
            {
                if ((strVergleich != null) && (strArt.CompareTo(strVergleich) == 0))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Lists the orders of one LAGER whose status is STATKOPF_OFFEN, STATKOPF_BEARBEITET or
        /// STATKOPF_GEBUCHT. The RUESTLAG index is entered at LAGER plus a blank status and read
        /// until LAGER changes or STATUS passes STATKOPF_GEBUCHT, which depends on that index
        /// ordering by LAGER and then STATUS. Each order is built from its row without a further
        /// seek, and the list is sorted by ID.
        /// </summary>
        public static AI_UmlRuest[] getRuestAuftraege(string strLager)
        {
            ArrayList listAuftraege = new ArrayList();
            using (DBDatei datei = new DBDatei("RUESTKOP"))
            {
                if (datei.isValid())
                {
                    datei.select("RUESTLAG");
                    datei.HISSeek(strLager + STATKOPF_OFFEN);
                    while (!datei.eof())
                    {
                        if ((datei.GetStr("LAGER") != strLager) || (0 < datei.GetStr("STATUS").CompareTo(STATKOPF_GEBUCHT)))
                        {
                            break;
                        }
                        listAuftraege.Add(new AI_UmlRuest(datei));
                        datei.HISSkip();
                    }
                    datei.close();
                }
            }
            listAuftraege.Sort();
            AI_UmlRuest[] ruestArray = new AI_UmlRuest[listAuftraege.Count];
            for (int i = 0; i < listAuftraege.Count; i++)
            {
                ruestArray[i] = (AI_UmlRuest) listAuftraege[i];
            }
            return ruestArray;
        }

        /// <summary>
        /// Collects what is still open on booked or printed orders whose FERTIG is "N": per
        /// position the amount is MENGE_SOLL - MENGE_IST - FERTIG, summed per article, optional
        /// target, location and size. Example: SOLL 5, IST 2, FERTIG 1 leaves 2; another order with
        /// the same key and 3 left raises the entry to 5. Only m_iSoll carries the amount; m_iIst
        /// stays 0.
        /// </summary>
        public static structRuestPos[] getUnFertigePositionen(string strFiliale, bool bMitAnFil)
        {
            DBDatei ruestKop = null;
            DBDatei ruestPos = null;
            DBDatei wvKopf = null;
            SortedList listPos = new SortedList();
            try
            {
                ruestKop = new DBDatei("RUESTKOP");
                ruestKop.select("RUESTSTS");
                ruestPos = new DBDatei("RUESTPOS");
                ruestPos.select("RUESTPOS");
                wvKopf = new DBDatei("WV_KOPF");
                wvKopf.select("WV_KOPF");
                int iSoll = 0;
                int iIst = 0;
                int iFertig = 0;
                // Two passes over the RUESTSTS index, first for STATKOPF_GEBUCHT with FERTIG "N",
                // then for STATKOPF_GEDRUCKT with "N"; the inner loop runs while FERTIG equals "N"
                // ignoring case.
                int iDurchlauf = 0;
                do
                {
                    string strSuchKey;
                    if (iDurchlauf == 0)
                    {
                        strSuchKey = STATKOPF_GEBUCHT + "N";
                    }
                    else if (iDurchlauf == 1)
                    {
                        strSuchKey = STATKOPF_GEDRUCKT + "N";
                    }
                    else
                    {
                        break;
                    }
                    iDurchlauf++;
                    if (ruestKop.HISSeek(strSuchKey) != 0)
                    {
                        continue;
                    }
                    do
                    {
                        // With strFiliale set, orders of any other LAGER are skipped; null takes
                        // every LAGER.
                        if ((strFiliale != null) && (strFiliale != ruestKop.GetStr("LAGER")))
                        {
                            ruestKop.HISSkip();
                        }
                        else
                        {
                            string strId = ruestKop.GetStr("ID");
                            if (ruestPos.HISSeek(strId) == 0)
                            {
                                do
                                {
                                    iSoll = ruestPos.GetInt("MENGE_SOLL");
                                    iIst = ruestPos.GetInt("MENGE_IST");
                                    if (iSoll != iIst)
                                    {
                                        iFertig = ruestPos.GetInt("FERTIG");
                                        if (iFertig < (iSoll - iIst))
                                        {
                                            string strIArtNr = ruestPos.GetStr("IARTNR");
                                            structRuestPos pos = new structRuestPos {
                                                m_strFil = ruestPos.GetStr("LAGR_FIL"),
                                                m_strEtage = ruestPos.GetStr("LAGR_ETAGE"),
                                                m_strGang = ruestPos.GetStr("LAGR_GANG"),
                                                m_strRegal = ruestPos.GetStr("LAGR_REGAL"),
                                                m_strFach = ruestPos.GetStr("LAGR_FACH"),
                                                m_strIArtNr = ruestPos.GetStr("IARTNR"),
                                                m_iGr = ruestPos.GetInt("GROESSE"),
                                                m_strAnFil = ruestKop.GetStr("FILIALE"),
                                                m_strRechNr = string.Empty,
                                                m_strRechPos = string.Empty,
                                                m_iContainer = 0
                                            };
                                            string strKey = strIArtNr;
                                            if (bMitAnFil)
                                            {
                                                // createRuestAuftrag writes zeros to FILIALE when it
                                                // appends to an existing order, so for "000" the
                                                // target is taken from ANFIL of the movement; the
                                                // literal assumes a three-character field.
                                                if ((string.Compare(pos.m_strAnFil, "000") == 0) && (wvKopf.HISSeek(strIArtNr + ruestPos.GetStr("VERSCHI_NR")) == 0))
                                                {
                                                    pos.m_strAnFil = wvKopf.GetStr("ANFIL");
                                                }
                                                strKey = strKey + pos.m_strAnFil;
                                            }
                                            // The SortedList key starts with IARTNR, so the
                                            // returned array is in key string order: article, then
                                            // target if requested, then location text and size.
                                            strKey = strKey + pos.m_strFil + pos.m_strEtage + pos.m_strGang + pos.m_strRegal + pos.m_strFach + pos.m_iGr.ToString();
                                            if (listPos.ContainsKey(strKey))
                                            {
                                                // Structs come out of the SortedList as copies, so
                                                // the updated value has to be stored back under its
                                                // key.
                                                pos = (structRuestPos) listPos[strKey];
                                                pos.m_iSoll += (iSoll - iIst) - iFertig;
                                                listPos[strKey] = pos;
                                            }
                                            else
                                            {
                                                pos.m_strArtikNr = ruestPos.GetStr("ARTIKEL_NR");
                                                pos.m_strGrBez = ruestPos.GetStr("GROESS_BEZ");
                                                pos.m_iSoll = (iSoll - iIst) - iFertig;
                                                listPos.Add(strKey, pos);
                                            }
                                        }
                                    }
                                    ruestPos.HISSkip();
                                }
                                while (!ruestPos.eof() && (ruestPos.GetStr("ID") == strId));
                            }
                            ruestKop.HISSkip();
                        }
                    }
                    while (!ruestKop.eof() && (string.Compare(ruestKop.GetStr("FERTIG"), "N", true) == 0));
                }
                while (!ruestKop.eof());
            }
            finally
            {
                if (ruestKop != null)
                {
                    if (ruestKop.isValid())
                    {
                        ruestKop.close();
                    }
                    ruestKop.Dispose();
                }
                if (ruestPos != null)
                {
                    if (ruestPos.isValid())
                    {
                        ruestPos.close();
                    }
                    ruestPos.Dispose();
                }
                if (wvKopf != null)
                {
                    if (wvKopf.isValid())
                    {
                        wvKopf.close();
                    }
                    wvKopf.Dispose();
                }
            }
            structRuestPos[] posArray = new structRuestPos[listPos.Count];
            IList values = listPos.GetValueList();
            for (int i = 0; i < values.Count; i++)
            {
                posArray[i] = (structRuestPos) values[i];
            }
            return posArray;
        }

        /// <summary>
        /// Books iAnz picked units against the outstanding amount of matching positions across all
        /// orders and returns how many were booked; units beyond the total outstanding are not
        /// booked. Rows are found through the RUESTART index by IARTNR, zero-padded size and
        /// location, and each takes min(outstanding, remaining iAnz) into FERTIG. Example: iAnz 5
        /// with rows outstanding 3 and 4 books 3 then 2 and returns 5.
        /// </summary>
        public static int aktualisierePosition(structRuestPos elem, int iAnz, bool bGefunden, bool bMitZielFil)
        {
            int iGebucht = 0;
            DBDatei ruestPos = null;
            DBDatei ruestKop = null;
            DBDatei wvKopf = null;
            try
            {
                ruestPos = new DBDatei("RUESTPOS");
                ruestPos.select("RUESTART");
                if (bMitZielFil)
                {
                    ruestKop = new DBDatei("RUESTKOP");
                    ruestKop.select("RUESTKOP");
                    wvKopf = new DBDatei("WV_KOPF");
                    wvKopf.select("WV_KOPF");
                }
                List<string> listFertigeIds = new List<string>();
                string strFormat = string.Format("{{0:D0{0}}}", ruestPos.GetFeldLen("GROESSE"));
                if (ruestPos.HISSeek(elem.m_strIArtNr + string.Format(strFormat, elem.m_iGr) + elem.m_strFil + elem.m_strEtage + elem.m_strGang + elem.m_strRegal + elem.m_strFach) == 0)
                {
                    int iSoll;
                    int iIst;
                    int iFertig;
                    int[] vKorrektur = null;
                    do
                    {
                        bool bPasst = true;
                        // With bMitZielFil only rows of orders whose target equals elem.m_strAnFil
                        // count; the target is the header FILIALE, or ANFIL of the movement when
                        // FILIALE is 0. A missing header or a non-numeric m_strAnFil excludes the
                        // row.
                        if (bMitZielFil)
                        {
                            if (ruestKop.HISHartSeek(ruestPos.GetStr("ID")) != 0)
                            {
                                bPasst = false;
                            }
                            else
                            {
                                try
                                {
                                    int iZielFil = ruestKop.GetInt("FILIALE");
                                    if ((iZielFil == 0) && (wvKopf.HISSeek(elem.m_strIArtNr + ruestPos.GetStr("VERSCHI_NR")) == 0))
                                    {
                                        iZielFil = wvKopf.GetInt("ANFIL");
                                    }
                                    if (Convert.ToInt32(elem.m_strAnFil) != iZielFil)
                                    {
                                        bPasst = false;
                                    }
                                }
                                catch (Exception)
                                {
                                    bPasst = false;
                                }
                            }
                        }
                        if (bPasst)
                        {
                            iSoll = ruestPos.GetInt("MENGE_SOLL");
                            iIst = ruestPos.GetInt("MENGE_IST");
                            if (iSoll != iIst)
                            {
                                iFertig = ruestPos.GetInt("FERTIG");
                                if (iFertig < (iSoll - iIst))
                                {
                                    string strArt = ruestPos.GetTrim("WVART");
                                    if (strArt.Length <= 0)
                                    {
                                        strArt = AI_Umlager.ArtUmlager;
                                    }
                                    int iRest = (iSoll - iIst) - iFertig;
                                    int iMenge = (iRest > iAnz) ? iAnz : iRest;
                                    // Stock correction per size: a found unit of a transfer type
                                    // is added to stock, a unit not found on a request type is
                                    // taken off it, other combinations leave stock alone; an empty
                                    // WVART counts as ArtUmlager.
                                    if (bGefunden && ((strArt == AI_Umlager.ArtUmlager) || ((strArt == AI_Umlager.ArtAutoUml) || (strArt == AI_Umlager.ArtKassUml))))
                                    {
                                        if (vKorrektur == null)
                                        {
                                            vKorrektur = new int[AI_Einstellungen.MaxGroesse];
                                        }
                                        vKorrektur[elem.m_iGr - 1] += iMenge;
                                    }
                                    else if (!bGefunden && ((strArt == AI_Umlager.ArtAnforder) || ((strArt == AI_Umlager.ArtAutoAnf) || (strArt == AI_Umlager.ArtKassAnf))))
                                    {
                                        if (vKorrektur == null)
                                        {
                                            vKorrektur = new int[AI_Einstellungen.MaxGroesse];
                                        }
                                        vKorrektur[elem.m_iGr - 1] -= iMenge;
                                    }
                                    iAnz -= iMenge;
                                    // A lock failure throws, with rows handled earlier in this
                                    // call already updated.
                                    if (!ruestPos.HISLock())
                                    {
                                        throw new ApplicationException(DBCode.DBGetText(0x1a, 3, 5));
                                    }
                                    ruestPos.Put("FERTIG", iFertig + iMenge);
                                    ruestPos.unlock();
                                    // Orders in which this row just became complete are remembered
                                    // once each, so their header FERTIG can be checked after the
                                    // walk.
                                    if ((ruestPos.GetInt("FERTIG") >= (iSoll - iIst)) && !listFertigeIds.Contains(ruestPos.GetStr("ID")))
                                    {
                                        listFertigeIds.Add(ruestPos.GetStr("ID"));
                                    }
                                    iGebucht += iMenge;
                                }
                            }
                        }
                        // The walk goes on while units remain and the next row has the same
                        // article, size and every location part.
                        ruestPos.HISSkip();
                    }
                    while (((iAnz > 0) && !ruestPos.eof()) && (((elem.m_strIArtNr == ruestPos.GetStr("IARTNR")) && ((elem.m_iGr == ruestPos.GetInt("GROESSE")) && ((elem.m_strFil == ruestPos.GetStr("LAGR_FIL")) && ((elem.m_strEtage == ruestPos.GetStr("LAGR_ETAGE")) && ((elem.m_strGang == ruestPos.GetStr("LAGR_GANG")) && ((elem.m_strRegal == ruestPos.GetStr("LAGR_REGAL")) && (elem.m_strFach == ruestPos.GetStr("LAGR_FACH"))))))))));
                    // Stock is corrected once at the end for all sizes, and only if some entry is
                    // non-zero; found and not-found amounts of opposite sign in one size, e.g. +2
                    // and -2, cancel to no correction.
                    if (vKorrektur != null)
                    {
                        bool bKorrektur = false;
                        int iMaxGroesse = AI_Einstellungen.MaxGroesse;
                        for (int index = 0; !bKorrektur && (index < iMaxGroesse); index++)
                        {
                            if (vKorrektur[index] != 0)
                            {
                                bKorrektur = true;
                            }
                        }
                        if (bKorrektur)
                        {
                            using (AI_Artikel artikel = new AI_Artikel(elem.m_strIArtNr))
                            {
                                if (artikel.IstPersistent())
                                {
                                    // The stock location is the row's LAGR_FIL; when that is blank
                                    // and AI_Einstellungen.LagerortErweitertVirtuell is off, the
                                    // configured location from getStandortLager is used.
                                    string standortLager = elem.m_strFil.Trim();
                                    if ((standortLager.Length == 0) && !AI_Einstellungen.LagerortErweitertVirtuell)
                                    {
                                        standortLager = getStandortLager();
                                    }
                                    int[] vBestand = artikel.getBestAll(standortLager);
                                    for (int i = 0; i < vBestand.Length; i++)
                                    {
                                        vBestand[i] += vKorrektur[i];
                                    }
                                    string strText = AI_Einstellungen.StockMngBestKorrTxt;
                                    string strGrund;
                                    string strRest;
                                    int iLenGrund = DBCode.DBGetFeldLen("BKORRPRT", "GRUND");
                                    if (strText.Length <= iLenGrund)
                                    {
                                        strGrund = strText;
                                        strRest = string.Empty;
                                    }
                                    else
                                    {
                                        strGrund = strText.Substring(0, iLenGrund);
                                        strRest = strText.Substring(iLenGrund);
                                    }
                                    artikel.korrigiereBestand(standortLager, vBestand, strGrund, strRest);
                                }
                            }
                        }
                    }
                    // Each remembered order is walked again on the RUESTPOS index, and its header
                    // FERTIG becomes "J" only if no row still has MENGE_SOLL above MENGE_IST plus
                    // FERTIG.
                    if ((listFertigeIds != null) && (listFertigeIds.Count > 0))
                    {
                        foreach (string strId in listFertigeIds)
                        {
                            ruestPos.select("RUESTPOS");
                            bool bAlleFertig = true;
                            if (ruestPos.HISSeek(strId) == 0)
                            {
                                do
                                {
                                    if (ruestPos.GetInt("MENGE_SOLL") > (ruestPos.GetInt("MENGE_IST") + ruestPos.GetInt("FERTIG")))
                                    {
                                        bAlleFertig = false;
                                        break;
                                    }
                                    ruestPos.HISSkip();
                                }
                                while (!ruestPos.eof() && (strId == ruestPos.GetStr("ID")));
                            }
                            if (bAlleFertig)
                            {
                                if (ruestKop == null)
                                {
                                    ruestKop = new DBDatei("RUESTKOP");
                                }
                                if (ruestKop.isValid())
                                {
                                    ruestKop.select("RUESTKOP");
                                    if ((ruestKop.HISSeek(strId) == 0) && ruestKop.HISLock())
                                    {
                                        ruestKop.Put("FERTIG", "J");
                                        ruestKop.unlock();
                                    }
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                if (ruestPos != null)
                {
                    if (ruestPos.isValid())
                    {
                        ruestPos.close();
                    }
                    ruestPos.Dispose();
                }
                if (ruestKop != null)
                {
                    if (ruestKop.isValid())
                    {
                        ruestKop.close();
                    }
                    ruestKop.Dispose();
                }
                if (wvKopf != null)
                {
                    if (wvKopf.isValid())
                    {
                        wvKopf.close();
                    }
                    wvKopf.Dispose();
                }
            }
            return iGebucht;
        }

        /// <summary>
        /// Reads the P_RENNENOR flag from SYSTEM.MEM on first access and keeps it for the life of
        /// the process, so a later change of the setting does not affect the sort in getPositionen
        /// until restart.
        /// </summary>
        protected static bool istKundeRennenorn
        {
            get
            {
                if (s_iKundeRennenorn < 0)
                {
                    s_iKundeRennenorn = DBMem.GetMemBool("SYSTEM.MEM", "P_RENNENOR") ? 1 : 0;
                }
                return (s_iKundeRennenorn == 1);
            }
        }

        /// <summary>
        /// Deletes every position of this order, clearing the marking of each row's movement before
        /// the row goes, and returns 0, or -1 when the order is not persistent or the database
        /// layer throws TALDEVIKException. An order without positions counts as success, and rows
        /// that cannot be locked stay without an error.
        /// </summary>
        protected int loescheRuestPositionen()
        {
            if (!this.Persistent)
            {
                return -1;
            }
            try
            {
                if (this.seekRUESTPOS() == 0)
                {
                    int id = this.getId();
                    while (!this.m_RUESTPOS.eof())
                    {
                        if (this.m_RUESTPOS.GetInt("ID") != id)
                        {
                            break;
                        }
                        // The successor is found before the delete and jumped to afterwards, so
                        // the walk resumes at the row after the deleted one; without a successor
                        // the loop ends.
                        int recNo = this.m_RUESTPOS.recNo();
                        int recNoNext = 0;
                        if (this.m_RUESTPOS.HISSkip() == 0)
                        {
                            recNoNext = this.m_RUESTPOS.recNo();
                        }
                        this.m_RUESTPOS.go(recNo);
                        // entferneMarkierung moves only m_WV_KOPF, so m_RUESTPOS stays on the row
                        // about to be deleted.
                        this.entferneMarkierung(this.m_RUESTPOS.GetStr("IARTNR"), this.m_RUESTPOS.GetStr("VERSCHI_NR"));
                        if (this.m_RUESTPOS.HISLock())
                        {
                            this.m_RUESTPOS.LoeschSatz();
                            this.m_RUESTPOS.unlock();
                        }
                        if (recNoNext <= 0)
                        {
                            break;
                        }
                        this.m_RUESTPOS.go(recNoNext);
                    }
                }
                return 0;
            }
            catch (TALDEVIKException)
            {
                return -1;
            }
        }

        /// <summary>
        /// The short form clears RUEST_ID as well.
        /// </summary>
        private int entferneMarkierung(string strIArtNr, string strVerschieNr)
        {
            return this.entferneMarkierung(strIArtNr, strVerschieNr, true);
        }

        /// <summary>
        /// Opens WV_KOPF if needed and clears the marking of the movement with this IARTNR and
        /// movement number; returns the OpenDatei result, which is 0 also when no such movement
        /// exists.
        /// </summary>
        private int entferneMarkierung(string strIArtNr, string strVerschieNr, bool bMitID)
        {
            int iRet = 0;
            if (this.m_WV_KOPF == null)
            {
                this.m_WV_KOPF = new DBDatei();
            }
            if (!this.m_WV_KOPF.isValid())
            {
                iRet = this.m_WV_KOPF.OpenDatei("WV_KOPF");
            }
            if (iRet == 0)
            {
                this.m_WV_KOPF.select("WV_KOPF");
                if (this.m_WV_KOPF.HISSeek(strIArtNr + strVerschieNr) == 0)
                {
                    this.entferneMarkierung(bMitID);
                }
            }
            return iRet;
        }

        private int entferneMarkierung()
        {
            return this.entferneMarkierung(true);
        }

        /// <summary>
        /// Acts on the WV_KOPF row the cursor is on. RUEST_ID is blanked when bMitID is set;
        /// LIEF_STATI and LIEF_NR are blanked only when LIEF_STATI holds the numeric 0 that
        /// createRuestAuftrag writes, so other delivery states are kept. Non-numeric LIEF_STATI
        /// text makes Convert.ToInt32 throw FormatException, and a failed lock changes nothing and
        /// still returns 0.
        /// </summary>
        private int entferneMarkierung(bool bMitID)
        {
            if (this.m_WV_KOPF.HISLock())
            {
                if (bMitID)
                {
                    this.m_WV_KOPF.Put("RUEST_ID", new string(' ', this.m_WV_KOPF.GetFeldLen("RUEST_ID")));
                }
                string trim = this.m_WV_KOPF.GetTrim("LIEF_STATI");
                if ((trim != string.Empty) && (Convert.ToInt32(trim) == 0))
                {
                    this.m_WV_KOPF.Put("LIEF_STATI", new string(' ', this.m_WV_KOPF.GetFeldLen("LIEF_STATI")));
                    this.m_WV_KOPF.Put("LIEF_NR", new string(' ', this.m_WV_KOPF.GetFeldLen("LIEF_NR")));
                }
                this.m_WV_KOPF.unlock();
            }
            return 0;
        }

        /// <summary>
        /// Clears only RUEST_ID of the movement found by the full key and leaves LIEF_STATI and
        /// LIEF_NR unchanged.
        /// </summary>
        private int entferneID(string strVerschieNr)
        {
            int iRet = 0;
            if (this.m_WV_KOPF == null)
            {
                this.m_WV_KOPF = new DBDatei();
            }
            if (!this.m_WV_KOPF.isValid())
            {
                iRet = this.m_WV_KOPF.OpenDatei("WV_KOPF");
            }
            if (iRet == 0)
            {
                this.m_WV_KOPF.select("WV_KOPF");
                if (this.m_WV_KOPF.HISSeek(strVerschieNr) == 0)
                {
                    this.entferneID();
                }
            }
            return iRet;
        }

        private int entferneID()
        {
            if (this.m_WV_KOPF.HISLock())
            {
                this.m_WV_KOPF.Put("RUEST_ID", new string(' ', this.m_WV_KOPF.GetFeldLen("RUEST_ID")));
                this.m_WV_KOPF.unlock();
            }
            return 0;
        }

        /// <summary>
        /// Positions m_RUESTKOP on this order's header and returns 0, -1 without an ID or valid
        /// file, or the error from OpenDatei, select or HISHartSeek. The seek runs only when the
        /// file was just opened or bForceIt is set; otherwise 0 is returned for whatever row the
        /// cursor is on. The ID is zero-padded to the field width, e.g. width 6 and ID 42 give
        /// "000042".
        /// </summary>
        protected int seekIt(bool bForceIt)
        {
            bool bGeoeffnet = false;
            int iRet = 0;
            if (this.m_iId <= 0)
            {
                return -1;
            }
            if (this.m_RUESTKOP == null)
            {
                this.m_RUESTKOP = new DBDatei();
            }
            if (!this.m_RUESTKOP.isValid())
            {
                iRet = this.m_RUESTKOP.OpenDatei(this.m_strNameRUESTKOP);
                if (iRet != 0)
                {
                    return iRet;
                }
                bGeoeffnet = true;
            }
            if (!this.m_RUESTKOP.isValid())
            {
                return -1;
            }
            if (bGeoeffnet | bForceIt)
            {
                iRet = this.m_RUESTKOP.select(this.m_strNameRUESTKOP);
                if (iRet != 0)
                {
                    return iRet;
                }
                string strFormat = string.Format("{{0:D0{0}}}", this.m_RUESTKOP.GetFeldLen("ID"));
                iRet = this.m_RUESTKOP.HISHartSeek(string.Format(strFormat, this.m_iId));
            }
            return iRet;
        }

        protected int seekRUESTPOS()
        {
            return this.seekRUESTPOS(null, null);
        }

        protected int seekRUESTPOS(string strKey)
        {
            return this.seekRUESTPOS(strKey, null);
        }

        /// <summary>
        /// Positions m_RUESTPOS on the first row whose key starts with the zero-padded order ID
        /// followed by strKey, in index strNTX or the default RUESTPOS index, and returns the
        /// HISSeek result; getId() may itself seek the header when no ID is cached.
        /// </summary>
        protected int seekRUESTPOS(string strKey, string strNTX)
        {
            if (this.getId() <= 0)
            {
                return -1;
            }
            int iRet = 0;
            if (this.m_RUESTPOS == null)
            {
                this.m_RUESTPOS = new DBDatei();
            }
            if (!this.m_RUESTPOS.isValid())
            {
                iRet = this.m_RUESTPOS.OpenDatei(this.m_strNameRUESTPOS);
                if (iRet != 0)
                {
                    return iRet;
                }
            }
            if (strNTX == null)
            {
                this.m_RUESTPOS.select(this.m_strNameRUESTPOS);
            }
            else
            {
                this.m_RUESTPOS.select(strNTX);
            }
            string strFormat = string.Format("{{0:D0{0}}}", this.m_RUESTPOS.GetFeldLen("ID"));
            if (strKey == null)
            {
                iRet = this.m_RUESTPOS.HISSeek(string.Format(strFormat, this.getId()));
            }
            else
            {
                iRet = this.m_RUESTPOS.HISSeek(string.Format(strFormat, this.getId()) + strKey);
            }
            return iRet;
        }

        /// <summary>
        /// Chooses the next header ID from the last RUESTKOP row and the counter, taking the
        /// larger, and stores it in the counter. Example: last ID 41 and counter 45 gives 45,
        /// counter 30 gives 42. An empty file or a deleted last row starts at 1, or at the counter
        /// value when that is at least 1 and below the maximum. Returns 0 when RUESTKOP cannot be
        /// opened.
        /// </summary>
        protected int getNextID(AI_Zaehler zaehler)
        {
            int iNextId = 0;
            DBDatei datei = new DBDatei("RUESTKOP");
            if (!datei.isValid())
            {
                return 0;
            }
            datei.select("RUESTKOP");
            if ((datei.bottom() != 0) || datei.deleted())
            {
                iNextId = 1;
                int iZaehler = zaehler.HoleZaehler();
                // iMax is the largest number that fits the ID field, 10 to the power of its width
                // minus 1, e.g. 9999 for width 4.
                int iMax = Convert.ToInt32(Math.Pow(10.0, (double) datei.GetFeldLen("ID")) - 1.0);
                if (((iZaehler + 1) > iNextId) && (iZaehler < iMax))
                {
                    iNextId = iZaehler;
                }
            }
            else
            {
                string strLetzteId = datei.GetStr("ID");
                if (strLetzteId.Trim() != string.Empty)
                {
                    int iMax = Convert.ToInt32(Math.Pow(10.0, (double) datei.GetFeldLen("ID")) - 1.0);
                    int iZaehler = zaehler.HoleZaehler();
                    iNextId = Convert.ToInt32(strLetzteId) + 1;
                    if ((iZaehler + 1) > iNextId)
                    {
                        iNextId = iZaehler;
                    }
                    // Past iMax the file is read from the top for the first gap in the ID
                    // sequence, e.g. IDs 1, 2, 5 give 3; without a gap iNextId keeps its value
                    // above iMax.
                    if (iNextId > iMax)
                    {
                        datei.HISTop();
                        if (!datei.eof())
                        {
                            int iAktuell = 0;
                            int iVorher = 0;
                            do
                            {
                                iAktuell = Convert.ToInt32(datei.GetStr("ID"));
                                if (iAktuell > (iVorher + 1))
                                {
                                    iNextId = iVorher + 1;
                                    break;
                                }
                                iVorher = iAktuell;
                                datei.HISSkip();
                            }
                            while (!datei.eof());
                        }
                    }
                }
            }
            if (iNextId > 0)
            {
                zaehler.PutZaehler(iNextId);
            }
            datei.close();
            datei.Dispose();
            return iNextId;
        }

        /// <summary>
        /// Orders by ascending ID; the argument must be an AI_UmlRuest, otherwise the cast throws
        /// InvalidCastException.
        /// </summary>
        public int CompareTo(object obj)
        {
            return (this.getId() - ((AI_UmlRuest) obj).getId());
        }

        /// <summary>
        /// Prefers the GetIniArbApp value and uses the GetIniApp value only when the first is blank
        /// after trimming, both read from section Ruesten, key Lager.
        /// </summary>
        private static string getStandortLager()
        {
            string strLager = getStandortLager(false).Trim();
            if (strLager.Length == 0)
            {
                strLager = getStandortLager(true);
            }
            return strLager;
        }

        private static string getStandortLager(bool bGlobal)
        {
            if (bGlobal)
            {
                return MiroRo.MiroRoNET.GetIniApp("Ruesten", "Lager", string.Empty);
            }
            return MiroRo.MiroRoNET.GetIniArbApp("Ruesten", "Lager", string.Empty);
        }

        /// <summary>
        /// Compares merged positions by LAGR_FIL, ETAGE, GANG, REGAL and FACH, then IARTNR as a
        /// number and then size. Each part is compared as integers when both parse, so "9" sorts
        /// before "10"; if either fails to parse, that part is compared as text, and equal parts
        /// pass on to the next one. When both LAGR_FIL values are blank or null, all location parts
        /// are skipped.
        /// </summary>
        public class SortComparerForStructRuestPos : IComparer
        {
            int IComparer.Compare(object x, object y)
            {
                structRuestPos pos1 = (structRuestPos) x;
                structRuestPos pos2 = (structRuestPos) y;
                string strFil1 = string.Empty;
                string strFil2 = string.Empty;
                try
                {
                    // Trim throws on null and the catch keeps the defaults: a null on pos1 leaves
                    // both strings empty, a null only on pos2 leaves strFil1 trimmed and strFil2
                    // empty.
                    strFil1 = pos1.m_strFil.Trim();
                    strFil2 = pos2.m_strFil.Trim();
                }
                catch (Exception)
                {
                }
                if ((strFil1.Length != 0) || (strFil2.Length != 0))
                {
                    try
                    {
                        int iFil1 = Convert.ToInt32(strFil1);
                        int iFil2 = Convert.ToInt32(strFil2);
                        if (iFil1 != iFil2)
                        {
                            // The integer difference is returned as it is; Sort uses only its
                            // sign.
                            return iFil1 - iFil2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strFil != null) || (pos2.m_strFil != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strFil.Trim().CompareTo(pos2.m_strFil.Trim());
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    // The remaining parts are parsed untrimmed; Convert.ToInt32 accepts
                    // surrounding spaces, while a blank or non-numeric value throws
                    // FormatException and is then compared as text.
                    try
                    {
                        int iEtage1 = Convert.ToInt32(pos1.m_strEtage);
                        int iEtage2 = Convert.ToInt32(pos2.m_strEtage);
                        if (iEtage1 != iEtage2)
                        {
                            return iEtage1 - iEtage2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strEtage != null) || (pos2.m_strEtage != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strEtage.CompareTo(pos2.m_strEtage);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    try
                    {
                        int iGang1 = Convert.ToInt32(pos1.m_strGang);
                        int iGang2 = Convert.ToInt32(pos2.m_strGang);
                        if (iGang1 != iGang2)
                        {
                            return iGang1 - iGang2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strGang != null) || (pos2.m_strGang != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strGang.CompareTo(pos2.m_strGang);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    try
                    {
                        int iRegal1 = Convert.ToInt32(pos1.m_strRegal);
                        int iRegal2 = Convert.ToInt32(pos2.m_strRegal);
                        if (iRegal1 != iRegal2)
                        {
                            return iRegal1 - iRegal2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strRegal != null) || (pos2.m_strRegal != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strRegal.CompareTo(pos2.m_strRegal);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    try
                    {
                        int iFach1 = Convert.ToInt32(pos1.m_strFach);
                        int iFach2 = Convert.ToInt32(pos2.m_strFach);
                        if (iFach1 != iFach2)
                        {
                            return iFach1 - iFach2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strFach != null) || (pos2.m_strFach != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strFach.CompareTo(pos2.m_strFach);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                }
                // IARTNR has to be numeric here; a non-numeric article number throws
                // FormatException, which ArrayList.Sort reports as InvalidOperationException.
                int iDiff = Convert.ToInt32(pos1.m_strIArtNr) - Convert.ToInt32(pos2.m_strIArtNr);
                if (iDiff != 0)
                {
                    return iDiff;
                }
                return pos1.m_iGr - pos2.m_iGr;
            }

            public SortComparerForStructRuestPos()
            {
            }
        }

        /// <summary>
        /// Re-implements IComparer, so ArrayList.Sort calls this Compare instead of the base one.
        /// It matches the base comparer except that LAGR_FIL is parsed and compared untrimmed and
        /// GANG is reordered on ETAGE 2 and 3.
        /// </summary>
        public class SortComparerForStructRuestPosForRennenorn : SortComparerForStructRuestPos, IComparer
        {
            int IComparer.Compare(object x, object y)
            {
                structRuestPos pos1 = (structRuestPos) x;
                structRuestPos pos2 = (structRuestPos) y;
                string strFil1 = string.Empty;
                string strFil2 = string.Empty;
                try
                {
                    strFil1 = pos1.m_strFil.Trim();
                    strFil2 = pos2.m_strFil.Trim();
                }
                catch (Exception)
                {
                }
                if ((strFil1.Length != 0) || (strFil2.Length != 0))
                {
                    try
                    {
                        int iFil1 = Convert.ToInt32(pos1.m_strFil);
                        int iFil2 = Convert.ToInt32(pos2.m_strFil);
                        if (iFil1 != iFil2)
                        {
                            return iFil1 - iFil2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strFil != null) || (pos2.m_strFil != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strFil.CompareTo(pos2.m_strFil);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    try
                    {
                        int iEtage1 = Convert.ToInt32(pos1.m_strEtage);
                        int iEtage2 = Convert.ToInt32(pos2.m_strEtage);
                        if (iEtage1 != iEtage2)
                        {
                            return iEtage1 - iEtage2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strEtage != null) || (pos2.m_strEtage != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strEtage.CompareTo(pos2.m_strEtage);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    try
                    {
                        int iGang1 = Convert.ToInt32(pos1.m_strGang);
                        int iGang2 = Convert.ToInt32(pos2.m_strGang);
                        if (iGang1 != iGang2)
                        {
                            // ETAGE is taken from pos1 only, since unequal parsed ETAGE values
                            // already returned above; a non-numeric ETAGE throws FormatException
                            // here and GANG falls back to text. On ETAGE 2 and 3 a GANG of 8 or
                            // more becomes 8 minus itself, so 8, 9 and 10 turn into 0, -1 and -2,
                            // giving the order 10, 9, 8, then 1 to 7.
                            int iEtage = Convert.ToInt32(pos1.m_strEtage);
                            if ((iEtage == 2) || (iEtage == 3))
                            {
                                if (iGang1 >= 8)
                                {
                                    iGang1 = 8 - iGang1;
                                }
                                if (iGang2 >= 8)
                                {
                                    iGang2 = 8 - iGang2;
                                }
                            }
                            return iGang1 - iGang2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strGang != null) || (pos2.m_strGang != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strGang.CompareTo(pos2.m_strGang);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    try
                    {
                        int iRegal1 = Convert.ToInt32(pos1.m_strRegal);
                        int iRegal2 = Convert.ToInt32(pos2.m_strRegal);
                        if (iRegal1 != iRegal2)
                        {
                            return iRegal1 - iRegal2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strRegal != null) || (pos2.m_strRegal != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strRegal.CompareTo(pos2.m_strRegal);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                    try
                    {
                        int iFach1 = Convert.ToInt32(pos1.m_strFach);
                        int iFach2 = Convert.ToInt32(pos2.m_strFach);
                        if (iFach1 != iFach2)
                        {
                            return iFach1 - iFach2;
                        }
                    }
                    catch (ArgumentException)
                    {
                        if ((pos1.m_strFach != null) || (pos2.m_strFach != null))
                        {
                            throw;
                        }
                    }
                    catch (FormatException)
                    {
                        int iCmp = pos1.m_strFach.CompareTo(pos2.m_strFach);
                        if (iCmp != 0)
                        {
                            return iCmp;
                        }
                    }
                }
                int iDiff = Convert.ToInt32(pos1.m_strIArtNr) - Convert.ToInt32(pos2.m_strIArtNr);
                if (iDiff != 0)
                {
                    return iDiff;
                }
                return pos1.m_iGr - pos2.m_iGr;
            }

            public SortComparerForStructRuestPosForRennenorn()
            {
            }
        }

        /// <summary>
        /// Value type for one merged position: location parts as stored in RUESTPOS, IARTNR and a
        /// size counted from 1, and quantities whose meaning depends on the producer, since
        /// getPositionen fills SOLL and IST sums while getUnFertigePositionen puts the outstanding
        /// amount in m_iSoll. m_strAnFil is the target the static aktualisierePosition checks when
        /// bMitZielFil is set.
        /// </summary>
        public struct structRuestPos
        {
            public string m_strFil;
            public string m_strEtage;
            public string m_strGang;
            public string m_strRegal;
            public string m_strFach;
            public string m_strIArtNr;
            public int m_iGr;
            public string m_strArtikNr;
            public string m_strGrBez;
            public int m_iSoll;
            public int m_iIst;
            public string m_strStatus;
            public string m_strAnFil;
            public string m_strRechNr;
            public string m_strRechPos;
            public int m_iContainer;
            public int m_iRecNo;
        }
    }
}
