/*
 * Keeps one inventory stock snapshot in three tables, all tied together by one ID. A header row in
 * WINVBLST holds name, text, stock date, start date and last user. WINVBEST holds size quantities
 * per article and branch, and WINVBPRT holds a protocol of the movements applied. sichereBestand
 * builds the snapshot from ARTDAT as of one date and adds complaint stock. korrigiereBestand then
 * moves it to another date by replaying the movements that fall between the two dates, each
 * through korrigiereBestandSatz. Getters cache header fields and re-read them through seekIt,
 * setters write through a locked row, and a static lock file marks a snapshot as being edited.
 */
using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using TaldeVik;
using MiroRo.Artikel;
using MiroRo.Misc;
using MiroRo.Umlagern;
using HisUsr;
using HISForm.Tools;

namespace MiroRo.Inventur
    {
    /// <summary>
    /// <para>Ein Datensatz der WINVBLST.</para>
    /// </summary>
    public class AI_InvBewBestand : AI_Modell
        {
        #region members

        /// <summary>
        /// Der Sperr-Stream in der Datei.
        /// </summary>
        private static FileStream s_fs = null;

        /// <summary>
        /// der Schreiber für den Sperr-Stream
        /// </summary>
        private static BinaryWriter s_writer = null;

        /// <summary>
        /// Key of the header row. It is 0 after reset and before insert, and seekIt refuses any
        /// value of 0 or below, so every getter or setter that touches the database needs a
        /// positive ID first.
        /// </summary>
        protected int m_iId;

        /// <summary>
        /// Cached NAME. Null means not read yet, so getName falls through to the database instead
        /// of returning the cache.
        /// </summary>
        protected string m_strName;

        protected string m_strText;

        /// <summary>
        /// Cached stock date. DateTime.MaxValue marks it as unknown: reset sets it, and an empty
        /// date field read as DateTime.MinValue is turned into MaxValue, so getBestDatum re-reads
        /// whenever it sees MaxValue.
        /// </summary>
        protected DateTime m_dtBestDatum;

        /// <summary>
        /// Cached STICHTAG, kept under the same MaxValue rule as m_dtBestDatum and used by the
        /// private start-date getter and setter.
        /// </summary>
        protected DateTime m_dtStichtag;

        /// <summary>
        /// Cached LASTUSER. reset puts -1 here, and setLastUser refuses negative values, so -1 can
        /// only come from reset.
        /// </summary>
        protected int m_iLastUser;

        /// <summary>
        /// DB of WINVBLST.
        /// </summary>
        protected DBDatei m_WINVBLST;

        /// <summary>
        /// DB of WINVBEST.
        /// </summary>
        protected DBDatei m_WINVBEST;

        /// <summary>
        /// DB of WINVBPRT.
        /// </summary>
        protected DBDatei m_WINVBPRT;

        /// <summary>
        /// DB of ARTDAT.
        /// </summary>
        protected DBDatei m_ARTDAT;

        /// <summary>
        /// DB of ART_EING.
        /// </summary>
        protected DBDatei m_ART_EING;

        /// <summary>
        /// DB of VERKAUF.
        /// </summary>
        protected DBDatei m_VERKAUF;

        /// <summary>
        /// DB of RCKNAHME.
        /// </summary>
        protected DBDatei m_RCKNAHME;

        /// <summary>
        /// DB of BKORRPRT.
        /// </summary>
        protected DBDatei m_BKORRPRT;

        /// <summary>
        /// DB of WV_KOPF.
        /// </summary>
        protected DBDatei m_WV_KOPF;

        /// <summary>
        /// DB of WV_POS.
        /// </summary>
        protected DBDatei m_WV_POS;

        /// <summary>
        /// DB of UMLAGER.
        /// </summary>
        protected DBDatei m_UMLAGER;

        /// <summary>
        /// DB of UMBARLIS.
        /// </summary>
        protected DBDatei m_UMBARLIS;

        /// <summary>
        /// DB of UMBAR.
        /// </summary>
        protected DBDatei m_UMBAR;

        /// <summary>
        /// DB of UM_LIST.
        /// </summary>
        protected DBDatei m_UM_LIST;

        /// <summary>
        /// DB of RV_REKLA.
        /// </summary>
        protected DBDatei m_RV_REKLA;

        /// <summary>
        /// DB of RV_FIL.
        /// </summary>
        protected DBDatei m_RV_FIL;

        /// <summary>
        /// DB of WINVBUCH.
        /// </summary>
        protected DBDatei m_WINVBUCH;

        /// <summary>
        /// Einstellungen for the programmweite Benutzung.
        /// </summary>
        protected AI_Einstellungen m_Einstellungen;

        #endregion members

        #region Properties

        /// <summary>
        /// Codes written to the VORGANG column of protocol rows. Each replay pass of
        /// korrigiereBestand hands one of them to korrigiereBestandSatz, so every WINVBPRT row
        /// shows which kind of movement produced it: WE receipts, VK sales, RCK returns, BK
        /// corrections, WV transfers, INV reconciliations.
        /// </summary>
        public static string VorgangWareneingang
            {
            get
                {
                return "WE";
                }
            }

        public static string VorgangVerkauf
            {
            get
                {
                return "VK";
                }
            }

        public static string VorgangRchnahme
            {
            get
                {
                return "RCK";
                }
            }

        public static string VorgangBestandkorr
            {
            get
                {
                return "BK";
                }
            }

        public static string VorgangWarenverschiebung
            {
            get
                {
                return "WV";
                }
            }

        public static string VorgangInvBestAblgleich
            {
            get
                {
                return "INV";
                }
            }

        #endregion properties

        #region constructors

        /// <summary>
        /// Konstruktor
        /// </summary>
        public AI_InvBewBestand()
            : base()
            {
            // The settings object is created before reset, because the bulk methods need
            // getMaxGroesse and the summary-branch markers from it. reset then marks every cached
            // field as unknown and closes any open file handles.
            m_Einstellungen = new AI_Einstellungen();
            reset();
            }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="iID">ID des Eintrags</param>
        public AI_InvBewBestand(int iID)
            : this()
            {
            // The instance becomes persistent only when load finds the record. On failure the
            // object still carries iID in m_iId, so callers have to check Persistent before
            // relying on it.
            if (load(iID))
                m_bIstPersistent = true;
            }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="WINVBLST">WIINVBLST-Datei mit Daten (muss bereits auf richtigen Satz stehen, s.o.)</param>
        protected AI_InvBewBestand(DBDatei WINVBLST)
            : this()
            {
            // getInvBewBestandsListe uses this constructor while scanning. Fields are copied from
            // the row the caller's cursor stands on, and the object is marked persistent without a
            // seek of its own. Its m_WINVBLST stays unopened until the first seekIt, which then
            // opens the file and hard-seeks the ID.
            m_bIstPersistent = true;
            m_iId = WINVBLST.GetInt("ID");
            m_strName = WINVBLST.GetStr("NAME");
            m_strText = WINVBLST.GetStr("TEXT");
            m_dtBestDatum = WINVBLST.GetDatum("BESTDATUM");
            // An empty date field comes back as DateTime.MinValue. It is stored as MaxValue, the
            // class-wide marker for not set, so the lazy getters keep asking the database.
            if (m_dtBestDatum == DateTime.MinValue)
                m_dtBestDatum = DateTime.MaxValue;
            m_dtStichtag = WINVBLST.GetDatum("STICHTAG");
            if (m_dtStichtag == DateTime.MinValue)
                m_dtStichtag = DateTime.MaxValue;
            m_iLastUser = WINVBLST.GetInt("LASTUSER");
            }

        #endregion constructors

        /// <summary>
        /// Lädt einen Datensatz.
        /// </summary>
        /// <param name="iID">ID des Datensatzes</param>
        /// <returns>True, wenn der Datensatz geladen werden konnte, sonst False.</returns>
        public bool load(int iID)
            {
            // Earlier state is discarded first, so loading into a used instance cannot mix the
            // fields of two records. reset also closes the files, which makes seekIt below reopen
            // the file and hard-seek.
            if (istPersistent(false) || m_iId > 0)
                reset();
            m_iId = iID;
            // seekIt(true) selects the WINVBLST index and seeks the padded ID. All fields are
            // copied only when the seek succeeds; otherwise they keep the values reset gave them.
            if (seekIt(true) == DBCode.__r4success)
                {
                m_bIstPersistent = true;
                m_iId = m_WINVBLST.GetInt("ID");
                m_strName = m_WINVBLST.GetStr("NAME");
                m_strText = m_WINVBLST.GetStr("TEXT");
                m_dtBestDatum = m_WINVBLST.GetDatum("BESTDATUM");
                if (m_dtBestDatum == DateTime.MinValue)
                    m_dtBestDatum = DateTime.MaxValue;
                m_dtStichtag = m_WINVBLST.GetDatum("STICHTAG");
                if (m_dtStichtag == DateTime.MinValue)
                    m_dtStichtag = DateTime.MaxValue;
                m_iLastUser = m_WINVBLST.GetInt("LASTUSER");
                }
            // The result is the persistent flag rather than the seek code. A failed seek leaves
            // the flag as reset left it.
            return m_bIstPersistent;
            }

        /// <summary>
        /// Setzt alle Member in ihren Grundstatus zurück.
        /// </summary>
        public void reset()
            {
            // init belongs to the base class. Afterwards every cached field gets its unknown
            // marker (0, null, MaxValue, -1) so the getters re-read. Closing all files forces the
            // next seekIt to reopen the file and reposition.
            init();
            m_iId = 0;
            m_strName = null;
            m_strText = null;
            m_dtBestDatum = DateTime.MaxValue;
            m_dtStichtag = DateTime.MaxValue;
            m_iLastUser = -1;
            closeDateien();
            }

        /// <summary>
        /// The finalizer passes false, so managed objects are left to their own finalizers.
        /// </summary>
        ~AI_InvBewBestand()
            {
            Dispose(false);
            }

        /// <summary>
        /// für IDisposable
        /// </summary>
        /// <param name="disposing"> false -> aufgerufen von finalize().
        ///                        true -> aufgerufen von IDisposable </param>
        protected override void Dispose(bool disposing)
            {
            // The flag makes a second Dispose a no-op. Only an explicit Dispose with disposing
            // true releases the DBDatei handles and the settings; from the finalizer only the flag
            // is set.
            if (!m_bDisposed)
                {
                if (disposing)
                    {
                    // beseitige managed Ressourcen
                    closeDateien();
                    // closeDateien has already closed the valid handles. The null checks skip the
                    // files this instance never opened, since each file is created on demand by
                    // the method that first needs it.
                    if (null != m_WINVBLST)
                        m_WINVBLST.Dispose();
                    if (null != m_WINVBEST)
                        m_WINVBEST.Dispose();
                    if (null != m_WINVBPRT)
                        m_WINVBPRT.Dispose();
                    if (null != m_ARTDAT)
                        m_ARTDAT.Dispose();
                    if (null != m_ART_EING)
                        m_ART_EING.Dispose();
                    if (null != m_VERKAUF)
                        m_VERKAUF.Dispose();
                    if (null != m_RCKNAHME)
                        m_RCKNAHME.Dispose();
                    if (null != m_BKORRPRT)
                        m_BKORRPRT.Dispose();
                    if (null != m_WINVBUCH)
                        m_WINVBUCH.Dispose();
                    if (null != m_WV_KOPF)
                        m_WV_KOPF.Dispose();
                    if (null != m_WV_POS)
                        m_WV_POS.Dispose();
                    if (null != m_UMLAGER)
                        m_UMLAGER.Dispose();
                    if (null != m_UMBARLIS)
                        m_UMBARLIS.Dispose();
                    if (null != m_UMBAR)
                        m_UMBAR.Dispose();
                    if (null != m_UM_LIST)
                        m_UM_LIST.Dispose();
                    if (null != m_RV_REKLA)
                        m_RV_REKLA.Dispose();
                    if (null != m_RV_FIL)
                        m_RV_FIL.Dispose();
                    if (null != m_Einstellungen)
                        m_Einstellungen.Dispose();
                    }
                }
            m_bDisposed = true;
            }

        // Datenbankmethoden

        /// <summary>
        /// <para>Ist dieser Eintrag schon in der Datenbank?</para>
        /// </summary>
        /// <param name="bRefresh"> true -> überprüft in der DB.
        ///                       false -> überprüft nur ob diese Instanz auf einen DB-Eintrag zeigt. </param>
        /// <returns> true -> dieser Eintrag ist bereits in der DB. </returns>
        public override bool istPersistent(bool bRefresh)
            {
            // With bRefresh the record is reloaded through load, which resets first, so values set
            // only in memory by a setter with bWrite false are lost. An ID of 0 or below answers
            // false without a database call. Without bRefresh the answer comes from the base class
            // istGueltig alone.
            if (bRefresh)
                {
                if (m_iId <= 0)
                    return false;
                return load(m_iId);
                }
            else
                return base.istGueltig();
            }

        /// <summary>
        /// <para>Schließt alle von dieser Klasse benutzten Datenbank_Dateien.</para>
        /// </summary>
        public override void closeDateien()
            {
            // A handle is closed only if it exists and is valid. The objects are kept, so seekIt
            // or the bulk methods can reopen them later. The lock file held by sperre is not
            // affected.
            if (null != m_WINVBLST && m_WINVBLST.isValid())
                m_WINVBLST.close();
            if (null != m_WINVBEST && m_WINVBEST.isValid())
                m_WINVBEST.close();
            if (null != m_WINVBPRT && m_WINVBPRT.isValid())
                m_WINVBPRT.close();
            if (null != m_ARTDAT && m_ARTDAT.isValid())
                m_ARTDAT.close();
            if (null != m_ART_EING && m_ART_EING.isValid())
                m_ART_EING.close();
            if (null != m_VERKAUF && m_VERKAUF.isValid())
                m_VERKAUF.close();
            if (null != m_RCKNAHME && m_RCKNAHME.isValid())
                m_RCKNAHME.close();
            if (null != m_BKORRPRT && m_BKORRPRT.isValid())
                m_BKORRPRT.close();
            if (null != m_WINVBUCH && m_WINVBUCH.isValid())
                m_WINVBUCH.close();
            if (null != m_WV_KOPF && m_WV_KOPF.isValid())
                m_WV_KOPF.close();
            if (null != m_WV_POS && m_WV_POS.isValid())
                m_WV_POS.close();
            if (null != m_UMLAGER && m_UMLAGER.isValid())
                m_UMLAGER.close();
            if (null != m_UMBARLIS && m_UMBARLIS.isValid())
                m_UMBARLIS.close();
            if (null != m_UMBAR && m_UMBAR.isValid())
                m_UMBAR.close();
            if (null != m_UM_LIST && m_UM_LIST.isValid())
                m_UM_LIST.close();
            if (null != m_RV_REKLA && m_RV_REKLA.isValid())
                m_RV_REKLA.close();
            if (null != m_RV_FIL && m_RV_FIL.isValid())
                m_RV_FIL.close();
            }

        /// <summary>
        /// <para>Sperrt den Inventurbestand, in deren Kontext die Methode aufgerufen wird.</para>
        /// </summary>
        /// <returns> true -> Die Sperre wurde erfolgreich ausgeführt. </returns>
        public bool sperre()
            {
            // Only a stored record can be locked. s_fs is static, so one lock file per process
            // exists at a time. If any instance already holds a lock, even one for another ID,
            // this returns true without creating a second file.
            if (!Persistent)
                return false;
            if (null != s_fs)
                return true;
            // seekIt(false) positions the cursor only when it had to open the file. The ID in the
            // file name is read from the current WINVBLST row, so the cursor must already stand on
            // this record.
            if (seekIt(false) != DBCode.__r4success)
                return false;
            try
                {
                // The lock file name is the DBCode.GetUSER() prefix, then INVBLST, the ID text as
                // stored, and .LOCK. For example, ID 42 in a 6-wide field gives
                // INVBLST000042.LOCK. FileShare.Read lets werSperrt read the owner, while any
                // second open for writing fails with IOException, reported here as false.
                s_fs = new FileStream(DBCode.GetUSER() +
                    "INVBLST" + m_WINVBLST.GetStr("ID") + ".LOCK",
                    FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read);
                }
            catch (IOException)
                {
                return false;
                }
            // The current user's ID is written as a 4-byte integer at the start of the file and
            // flushed at once. werSperrt can then read it while this stream stays open until
            // entsperre.
            s_writer = new BinaryWriter(s_fs);
            s_writer.Write(((USR_User)USR_HisMandant.Exemplar()).GetId());
            s_writer.Flush();
            return true;
            }

        /// <summary>
        /// <para>Entsperrt diesen Inventurbestand, falls er zuvor vom selben Nutzer gesperrt wurde.</para>
        /// </summary>
        public void entsperre()
            {
            // Nothing happens for a non-persistent object. The writer and stream are static, so
            // calling this on any persistent instance releases the lock this process holds,
            // whichever ID it belongs to.
            if (Persistent)
                {
                if (null != s_writer)
                    {
                    // Closing the BinaryWriter also closes the stream under it. s_fs is still
                    // closed explicitly, and its file is deleted by name, so the next sperre
                    // starts with a fresh file.
                    s_writer.Close();
                    s_writer = null;
                    }
                if (null != s_fs)
                    {
                    s_fs.Close();
                    File.Delete(s_fs.Name);
                    s_fs = null;
                    }
                }
            }

        /// <summary>
        /// <para>Entsperrt diesen Inventurbestand, falls er zuvor vom selben Nutzer gesperrt wurde.</para>
        /// </summary>
        /// <returns> >=0 -> der Client mit der angegebenen ID sperrt, sonst -1 bei Fehler, 0 sonst. </returns>
        public int werSperrt()
            {
            // Returns 0 when nobody holds the lock, the owner's user ID when another handle holds
            // it, and -1 on a seek or I/O failure. seekIt(true) repositions first because the file
            // name is built from the ID of the current row.
            FileStream fs = null;
            if (seekIt(true) != DBCode.__r4success)
                return -1;
            //pruefen, ob ueberhaupt eine Sperre vorliegt
            try
                {
                // First probe: an open for read and write succeeds only when no other handle keeps
                // the file with FileShare.Read. Success, or a missing file, therefore means the
                // lock is free; a left-over file that nobody keeps open counts as free.
                fs = new FileStream(DBCode.GetUSER() +
                    "INVBLST" + m_WINVBLST.GetStr("ID") + ".LOCK",
                    FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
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
            //pruefen, wer sperrt
            try
                {
                // An IOException in the probe means someone keeps the file open. This second open
                // asks only for read access and shares read/write, which the owner's
                // FileShare.Read allows, so the stored user ID can be read. If the file has
                // vanished in between, the lock is reported as free.
                fs = new FileStream(DBCode.GetUSER() +
                    "INVBLST" + m_WINVBLST.GetStr("ID") + ".LOCK",
                    FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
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
                // Reads the Int32 that sperre wrote. Reader and stream are closed in finally on
                // every path; on a file shorter than four bytes ReadInt32 throws
                // EndOfStreamException to the caller.
                return reader.ReadInt32();
                }
            finally
                {
                if (null != reader)
                    reader.Close();
                if (null != fs)
                    fs.Close();
                }
            }

        /// <summary>
        /// <para>Liefert die ID dieses Eintrags.</para>
        /// </summary>
        /// <returns> Unique Schlüssel des Eintrags >0 -> OK. </returns>
        public int getId()
            {
            return getId(false);
            }

        /// <summary>
        /// <para>Liefert die ID dieses Eintrags.</para>
        /// </summary>
        /// <param name="bRefresh"> true -> versucht an die DB-Daten zu kommen. </param>
        /// <returns> Unique Schlüssel des Eintrags >0 -> OK. </returns>
        public int getId(bool bRefresh)
            {
            // A cached positive ID is returned without touching the database. Otherwise the ID is
            // read from the current WINVBLST row. With bRefresh false, seekIt repositions only if
            // it had to open the file, so this relies on the cursor still standing on this record.
            // The result 0 means no stored record or a failed seek.
            if (!bRefresh && m_iId > 0)
                return m_iId;
            if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
                return 0;
            m_iId = m_WINVBLST.GetInt("ID");
            return m_iId;
            }

        /// <summary>
        /// <para>Liefert den Namen des Bestands.</para>
        /// </summary>
        /// <returns> Name des Bestands </returns>
        public string getName()
            {
            return getName(false);
            }

        /// <summary>
        /// <para>Liefert den Namen des Bestands.</para>
        /// </summary>
        /// <param name="bRefresh"> true -> versucht an die DB-Daten zu kommen. </param>
        /// <returns> Name des Bestands </returns>
        public string getName(bool bRefresh)
            {
            // The cached name is returned as a copy. A null cache or bRefresh reads NAME from the
            // row found by seekIt. A non-persistent object or a failed seek returns an empty
            // string, not null, and leaves the cache unchanged.
            if (!bRefresh && m_strName != null)
                return String.Copy(m_strName);
            if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
                return new String(' ', 0);
            m_strName = m_WINVBLST.GetStr("NAME");
            return String.Copy(m_strName);
            }

        /// <summary>
        /// <para>Liefert den Text der Bewertung.</para>
        /// </summary>
        /// <returns>Text der Bewertung.</returns>
        public string getText()
            {
            return getText(false);
            }

        /// <summary>
        /// <para>Liefert den Text der Bewertung.</para>
        /// </summary>
        /// <param name="bRefresh">True -> aktualisieret bzw. lädt neu.</param>
        /// <returns>Text der Bewertung.</returns>
        public string getText(bool bRefresh)
            {
            // Same caching and fallback rules as getName, applied to the TEXT field.
            if (!bRefresh && m_strText != null)
                return String.Copy(m_strText);
            if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
                return new String(' ', 0);
            m_strText = m_WINVBLST.GetStr("TEXT");
            return String.Copy(m_strText);
            }

        /// <summary>
        /// <para>Liefert den Bestandsdatum.</para>
        /// </summary>
        /// <returns> Bestandsdatum </returns>
        public DateTime getBestDatum()
            {
            return getBestDatum(false);
            }

        /// <summary>
        /// <para>Liefert den Bestandsdatum.</para>
        /// </summary>
        /// <param name="bRefresh"> true -> versucht an die DB-Daten zu kommen. </param>
        /// <returns> Bestandsdatum </returns>
        public DateTime getBestDatum(bool bRefresh)
            {
            // MaxValue is both the not-cached marker and the failure result. A record whose
            // BESTDATUM is empty is therefore read again on every call and still returns MaxValue.
            if (!bRefresh && m_dtBestDatum != DateTime.MaxValue)
                return m_dtBestDatum;
            if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
                return DateTime.MaxValue;
            m_dtBestDatum = m_WINVBLST.GetDatum("BESTDATUM");
            if (m_dtBestDatum == DateTime.MinValue)
                m_dtBestDatum = DateTime.MaxValue;
            return m_dtBestDatum;
            }

        /// <summary>
        /// <para>Liefert den ältestensten Datum des Bestands.</para>
        /// </summary>
        /// <returns> DateTime -> Datum, ab dem der Bestand aktiv wird. </returns>
        private DateTime getBestDatumStart()
            {
            // Private; kopiereBestand uses it to carry STICHTAG over to a copy.
            return getBestDatumStart(false);
            }

        /// <summary>
        /// <para>Liefert den ältestensten Datum des Bestands.</para>
        /// </summary>
        /// <param name="bRefresh"> true -> versucht an die DB-Daten zu kommen. </param>
        /// <returns> DateTime -> Datum, ab dem der Bestand aktiv wird. </returns>
        private DateTime getBestDatumStart(bool bRefresh)
            {
            // Same caching rules as getBestDatum, applied to STICHTAG.
            if (!bRefresh && m_dtStichtag != DateTime.MaxValue)
                return m_dtStichtag;
            if (!Persistent || seekIt(bRefresh) != DBCode.__r4success)
                return DateTime.MaxValue;
            m_dtStichtag = m_WINVBLST.GetDatum("STICHTAG");
            if (m_dtStichtag == DateTime.MinValue)
                m_dtStichtag = DateTime.MaxValue;
            return m_dtStichtag;
            }

        /// <summary>
        /// <para>setter method for attribute name
        /// @param strName   new value for attribute strName
        ///</para>
        /// </summary>
        /// <param name="strName"> name </param>
        /// <returns> true -> Datensatz-Name erfolgreich verändert. </returns>
        public bool setName(string strName)
            {
            return setName(strName, true);
            }

        /// <summary>
        /// <para>setter method for attribute name
        /// @param strName   new value for attribute strName
        ///</para>
        /// </summary>
        /// <param name="strName"> name </param>
        /// <param name="bWrite"> true -> schreibt direkt in die DB-Datei
        ///                    false -> schreibt nur in das betreffende Eigenschaft </param>
        /// <returns> true -> Datensatz-Eigenschaft erfolgreich verändert. </returns>
        public bool setName(string strName, bool bWrite)
            {
            // m_bLocked is cleared on entry and set only when the row lock fails, so after a false
            // result a caller can tell a lock conflict from other failures. With bWrite false only
            // the cache changes and the result is always true. String.Copy throws
            // ArgumentNullException for a null strName.
            m_bLocked = false;
            bool bRet = true;
            if (!bWrite)
                m_strName = String.Copy(strName);
            else
                {
                // seekIt(false) does not move a cursor that is already open. The write therefore
                // goes to the row WINVBLST currently stands on, which must be this record.
                if (seekIt(false) != DBCode.__r4success)
                    bRet = false;
                else if (!m_WINVBLST.HISLock())
                    {
                    m_bLocked = true;
                    bRet = false;
                    }
                else
                    {
                    // The cache is updated only after Put reports success, and the row lock is
                    // released on both outcomes.
                    if (m_WINVBLST.Put("NAME", strName) == DBCode.__r4success)
                        m_strName = String.Copy(strName);
                    else
                        bRet = false;
                    m_WINVBLST.unlock();
                    }
                }
            return bRet;
            }

        /// <summary>
        /// <para>Setzt den Text der Bewertung.</para>
        /// </summary>
        /// <param name="strText">Bewertungstext.</param>
        /// <returns>True, bei Erfolg.</returns>
        public bool setText(string strText)
            {
            return setText(strText, true);
            }

        /// <summary>
        /// <para>Setzt den Text der Bewertung.</para>
        /// </summary>
        /// <param name="strText">Bewertungstext.</param>
        /// <param name="bWrite">True, wenn auch in DB geschrieben werden soll.</param>
        /// <returns>True, bei Erfolg.</returns>
        public bool setText(string strText, bool bWrite)
            {
            // Same lock, cache and return pattern as setName, written to the TEXT field.
            m_bLocked = false;
            bool bRet = true;
            if (!bWrite)
                m_strText = String.Copy(strText);
            else
                {
                if (seekIt(false) != DBCode.__r4success)
                    bRet = false;
                else if (!m_WINVBLST.HISLock())
                    {
                    m_bLocked = true;
                    bRet = false;
                    }
                else
                    {
                    if (m_WINVBLST.Put("TEXT", strText) == DBCode.__r4success)
                        m_strText = String.Copy(strText);
                    else
                        bRet = false;
                    m_WINVBLST.unlock();
                    }
                }
            return bRet;
            }

        /// <summary>
        /// <para>Setter method for attribute dtBestDatum.</para>
        /// </summary>
        /// <param name="dtBestDatum"> neues Bestandsdatum </param>
        /// <returns> true -> Datensatz-Name erfolgreich verändert. </returns>
        public bool setBestDatum(DateTime dtBestDatum)
            {
            return setBestDatum(dtBestDatum, true);
            }

        /// <summary>
        /// <para>Setter method for attribute dtBestDatum.</para>
        /// </summary>
        /// <param name="dtBestDatum"> neues Bestandsdatum </param>
        /// <param name="bWrite"> true -> schreibt direkt in die DB-Datei
        ///                    false -> schreibt nur in das betreffende Eigenschaft </param>
        /// <returns> true -> Datensatz-Eigenschaft erfolgreich verändert. </returns>
        public bool setBestDatum(DateTime dtBestDatum, bool bWrite)
            {
            // Same pattern as setName, but the date is written through PutDatum. Storing MaxValue
            // with bWrite false marks the date as unknown again for getBestDatum.
            m_bLocked = false;
            bool bRet = true;
            if (!bWrite)
                m_dtBestDatum = dtBestDatum;
            else
                {
                if (seekIt(false) != DBCode.__r4success)
                    bRet = false;
                else if (!m_WINVBLST.HISLock())
                    {
                    m_bLocked = true;
                    bRet = false;
                    }
                else
                    {
                    if (m_WINVBLST.PutDatum("BESTDATUM", dtBestDatum) == DBCode.__r4success)
                        m_dtBestDatum = dtBestDatum;
                    else
                        bRet = false;
                    m_WINVBLST.unlock();
                    }
                }
            return bRet;
            }

        /// <summary>
        /// <para>Setter method for attribute dtBestDatumStart.</para>
        /// </summary>
        /// <param name="dtBestDatum"> neuer Datum, di der Bestand gelten soll. </param>
        /// <returns> true -> Datensatz-Name erfolgreich verändert. </returns>
        private bool setBestDatumStart(DateTime dtBestDatumStart)
            {
            return setBestDatumStart(dtBestDatumStart, true);
            }

        /// <summary>
        /// <para>Setter method for attribute dtBestDatumStart.</para>
        /// </summary>
        /// <param name="dtBestDatum"> neuer Datum, di der Bestand gelten soll. </param>
        /// <param name="bWrite"> true -> schreibt direkt in die DB-Datei
        ///                    false -> schreibt nur in das betreffende Eigenschaft </param>
        /// <returns> true -> Datensatz-Eigenschaft erfolgreich verändert. </returns>
        private bool setBestDatumStart(DateTime dtBestDatumStart, bool bWrite)
            {
            // Private counterpart of setBestDatum for STICHTAG, following the same lock and cache
            // pattern; kopiereBestand uses it.
            m_bLocked = false;
            bool bRet = true;
            if (!bWrite)
                m_dtStichtag = dtBestDatumStart;
            else
                {
                if (seekIt(false) != DBCode.__r4success)
                    bRet = false;
                else if (!m_WINVBLST.HISLock())
                    {
                    m_bLocked = true;
                    bRet = false;
                    }
                else
                    {
                    if (m_WINVBLST.PutDatum("STICHTAG", dtBestDatumStart) == DBCode.__r4success)
                        m_dtStichtag = dtBestDatumStart;
                    else
                        bRet = false;
                    m_WINVBLST.unlock();
                    }
                }
            return bRet;
            }

        /// <summary>
        /// <para>setter method for attribute lastUser
        /// @param iLastUser neue ID des letzten Nutzers
        ///</para>
        /// </summary>
        /// <param name="iLastUser"> ID des letzten Nutzers </param>
        /// <returns> true -> Datensatz-Name erfolgreich verändert. </returns>
        public bool setLastUser(int iLastUser)
            {
            return setLastUser(iLastUser, true);
            }

        /// <summary>
        /// <para>setter method for attribute lastUser
        /// @param iLastUser neue ID des letzten Nutzers
        ///</para>
        /// </summary>
        /// <param name="iLastUser"> ID des letzten Nutzers </param>
        /// <param name="bWrite"> true -> schreibt direkt in die DB-Datei
        ///                    false -> schreibt nur in das betreffende Eigenschaft </param>
        /// <returns> true -> Datensatz-Eigenschaft erfolgreich verändert. </returns>
        public bool setLastUser(int iLastUser, bool bWrite)
            {
            m_bLocked = false;
            // Negative IDs are refused before any database access, so -1, the reset marker, can
            // never be written. m_bLocked is already cleared at that point.
            if (iLastUser < 0)
                return false;
            bool bRet = true;
            if (!bWrite)
                m_iLastUser = iLastUser;
            else
                {
                if (seekIt(false) != DBCode.__r4success)
                    bRet = false;
                else if (!m_WINVBLST.HISLock())
                    {
                    m_bLocked = true;
                    bRet = false;
                    }
                else
                    {
                    // Builds a zero-padding format from the field width. For a LASTUSER field of
                    // length 5, the doubled braces yield "{0:D05}", and user 42 is stored as
                    // "00042". The same idiom pads every ID key in this class, so keys compare as
                    // fixed-width text.
                    string strFStr = String.Format("{{0:D0{0}}}", m_WINVBLST.GetFeldLen("LASTUSER"));
                    if (m_WINVBLST.Put("LASTUSER", String.Format(strFStr, iLastUser)) == DBCode.__r4success)
                        m_iLastUser = iLastUser;
                    else
                        bRet = false;
                    m_WINVBLST.unlock();
                    }
                }
            return bRet;
            }

        /// <summary>
        /// <para>setter method for attribute lastUser
        /// @param iLastUser neue ID des letzten Nutzers
        ///</para>
        /// </summary>
        /// <returns> true -> Datensatz-Eigenschaft erfolgreich verändert. </returns>
        public bool setLastUser()
            {
            return setLastUser(true);
            }

        /// <summary>
        /// <para>setter method for attribute lastUser
        /// @param iLastUser neue ID des letzten Nutzers
        /// <br>Es wird die aktuelle Nutzer-ID benutzt!</br>
        ///</para>
        /// </summary>
        /// <param name="bWrite"> true -> schreibt direkt in die DB-Datei
        ///                    false -> schreibt nur in das betreffende Eigenschaft </param>
        /// <returns> true -> Datensatz-Eigenschaft erfolgreich verändert. </returns>
        public bool setLastUser(bool bWrite)
            {
            // Uses the ID of the user returned by USR_HisMandant.Exemplar(); a negative ID from
            // there is refused by the overload above.
            return setLastUser(((USR_User)USR_HisMandant.Exemplar()).GetId(), bWrite);
            }

        /// <summary>
        /// <para>Schreibt den Datensatz in die zugehörige Datenbank-Datei.</para>
        /// </summary>
        /// <returns> bei Erfolg die ID des eingefügten Datensatzes, sonst 0. </returns>
        public int insert()
            {
            // The header file is opened on demand, and a file that cannot be opened gives 0.
            // Automatic AZ writing is switched off for the whole insert and restored in finally,
            // so SchreibeAZ below runs once, after all fields are set.
            if (null == m_WINVBLST)
                m_WINVBLST = new DBDatei("WINVBLST");
            if (!m_WINVBLST.isValid())
                m_WINVBLST.OpenDatei("WINVBLST");
            if (!m_WINVBLST.isValid())
                return 0;
            bool bAutoAzOld = m_WINVBLST.SetAutoAZ(false);
            m_WINVBLST.select("WINVBLST");
            try
                {
                AI_Zaehler.ZAEHLER_ID eZaehlerId = AI_Zaehler.ZAEHLER_ID.INVENTUR_RESTTAGE;
                // An AI_Zaehler for INVENTUR_RESTTAGE is held while the next ID is picked and the
                // row is appended, and UnLockZaehler is called afterwards. If the counter is not
                // valid, -1 is returned without inserting; the finally block still restores the AZ
                // setting.
                using (AI_Zaehler cZaehler = new AI_Zaehler(eZaehlerId, true))
                    {
                    if (!cZaehler.istGueltig())
                        return -1;
                    // getNextID works on its own handle. A result of 0 leaves m_iId at 0, skips
                    // the append, and makes insert return 0.
                    m_iId = getNextID();
                    if (m_iId > 0)
                        {
                        if (m_WINVBLST.NeuAppend() != DBCode.__r4success)
                            m_iId = 0;
                        else
                            {
                            // The ID is written padded to the field width and flushed right after
                            // the append, before the other fields. From here on the object counts
                            // as persistent.
                            string strFStr = String.Format("{{0:D0{0}}}", m_WINVBLST.GetFeldLen("ID"));
                            m_WINVBLST.Put("ID", String.Format(strFStr, m_iId));
                            m_WINVBLST.flush();
                            m_bIstPersistent = true;
                            // Only fields that hold a value are written; a null string or a
                            // MaxValue stock date leaves the column empty in the new row.
                            if (m_strName != null)
                                m_WINVBLST.Put("NAME", m_strName);
                            if (m_strText != null)
                                m_WINVBLST.Put("TEXT", m_strText);
                            if (m_dtBestDatum != DateTime.MaxValue)
                                m_WINVBLST.PutDatum("BESTDATUM", m_dtBestDatum);
                            m_WINVBLST.PutDatum("STICHTAG", m_dtBestDatum);
                            int iUserId = ((USR_User)USR_HisMandant.Exemplar()).GetId();
                            // LASTUSER is set to the inserting user; a negative session ID is not
                            // written.
                            if (iUserId >= 0)
                                {
                                strFStr = String.Format("{{0:D0{0}}}", m_WINVBLST.GetFeldLen("LASTUSER"));
                                m_WINVBLST.Put("LASTUSER", String.Format(strFStr, iUserId));
                                }
                            // SchreibeAZ and unlock complete the new row. The method then returns
                            // the new ID, 0 on failure, or -1 from the counter check.
                            m_WINVBLST.SchreibeAZ();
                            m_WINVBLST.unlock();
                            }
                        }
                    cZaehler.UnLockZaehler();
                    }
                }
            finally
                {
                m_WINVBLST.SetAutoAZ(bAutoAzOld);
                }
            return m_iId;
            }

        /// <summary>
        /// <para>Löscht diesen Datensatz aus der zugehörigen Datenbank-Datei.</para>
        /// </summary>
        /// <returns> false -> Der Eintrag konnte nicht gelöscht werden. </returns>
        public bool loesche()
            {
            // getId(true) reads the ID from the database, so a record that no longer exists gives
            // 0 and nothing is deleted. A snapshot still referenced by any valuation listed by
            // AI_InvBewertung.getInvBewertungenListeMitBestand is kept.
            int iId = getId(true);
            if (iId <= 0)
                return false;
            if (AI_InvBewertung.getInvBewertungenListeMitBestand(iId).Length > 0)
                return false;
            bool bRet = false;
            // Protocol and stock rows are deleted first and the header last. A failure in the
            // child tables leaves the header in place, and the method returns false.
            if (loescheProt() != DBCode.__r4success || loescheBestand() != DBCode.__r4success)
                bRet = false;
            else
                {
                bRet = true;
                // The header row is found again by its padded ID. If the row lock fails, the
                // record stays and false is returned. On success reset clears the cached fields,
                // so the instance then behaves like a new, unsaved one.
                m_WINVBLST.select("WINVBLST");
                string strFStr = String.Format("{{0:D0{0}}}", m_WINVBLST.GetFeldLen("ID"));
                if (m_WINVBLST.HISHartSeek(String.Format(strFStr, iId)) == DBCode.__r4success)
                    {
                    if (m_WINVBLST.HISLock())
                        {
                        m_WINVBLST.LoeschSatz();
                        m_WINVBLST.unlock();
                        }
                    else
                        bRet = false;
                    }
                }
            if (bRet)
                reset();
            return bRet;
            }

        /// <summary>
        /// <para>Überprüft von außen, ob ein Bestandsname vergeben ist.</para>
        /// </summary>
        /// <param name="strName"> Name, der gesucht ist. </param>
        /// <param name="iId"> >0 -> ID des gefundenen Eintrag. </param>
        /// <returns> true -> Der Name ist frei. </returns>
        public static bool istNameFrei(string strName, ref int iId)
            {
            // A separate handle is opened and disposed, so the scan moves no instance's cursor.
            // The comparison trims both sides and is case-sensitive: " Lager" matches "Lager", but
            // "lager" does not. On a match, iId gets that row's ID and false is returned. If the
            // file cannot be opened, iId is -1 and the name counts as taken.
            using (DBDatei WINVBLST = new DBDatei("WINVBLST"))
                {
                if (!WINVBLST.isValid())
                    {
                    iId = -1;
                    return false;
                    }
                WINVBLST.select("WINVBLST");
                WINVBLST.HISTop();
                string strNameTmp = strName.Trim();
                while (!WINVBLST.eof())
                    {
                    //case-sensitive
                    if (WINVBLST.GetStr("NAME").Trim() == strNameTmp)
                        {
                        iId = WINVBLST.GetInt("ID");
                        return false;
                        }
                    WINVBLST.HISSkip();
                    }
                }
            iId = -1;
            return true;
            }

        /// <summary>
        /// <para>Liefert alle momentan vorhandene Objekt-Instanzen.</para>
        /// </summary>
        /// <returns> AI_InvBewBestand[] alle InvBewBestand Ereignisse </returns>
        public static AI_InvBewBestand[] getInvBewBestandsListe()
            {
            // Each row reached by HISTop and HISSkip becomes one object through the row
            // constructor, in index order. If the file cannot be opened, the result is an empty
            // array, never null. The objects hold DBDatei handles and are disposable, so callers
            // should dispose them.
            ArrayList arr = new ArrayList();
            using (DBDatei WINVBLST = new DBDatei("WINVBLST"))
                {
                if (WINVBLST.isValid())
                    {
                    WINVBLST.select("WINVBLST");
                    WINVBLST.HISTop();
                    while (!WINVBLST.eof())
                        {
                        arr.Add(new AI_InvBewBestand(WINVBLST));
                        WINVBLST.HISSkip();
                        }
                    WINVBLST.close();
                    }
                }
            AI_InvBewBestand[] ret = new AI_InvBewBestand[arr.Count];
            for (int i = 0; i < arr.Count; i++)
                ret[i] = (AI_InvBewBestand)arr[i];
            return ret;
            }

        /// <summary>
        /// Ermittelt anhand des aktuellen Datums den Bestand. Evtl. Doppelte Einträge
        /// werden dabei korrigiert.
        /// </summary>
        /// <param name="wait"> AI_WaitForm, zu zeigendes Fenster. </param>
        /// <returns> int -&lt; 0 wenn die Methode keine Bestandsdaten ermitteln konnte,
        ///                     = 1 wenn der Vorgang abgebrochen wurde (bei Wait-Form) </returns>
        public int sichereBestand(AI_WaitForm wait)
            {
            return sichereBestand(DateTime.Today, wait);
            }

        /// <summary>
        /// Ermittelt anhand eines Bestandsdatums den Bestand. Evtl. Doppelte Einträge
        /// werden dabei korrigiert.
        /// </summary>
        /// <param name="dtDatum"> DateTime Bestandsdatum, auf das der Bestand abgeglichen sein soll. </param>
        /// <param name="wait"> AI_WaitForm, zu zeigendes Fenster. </param>
        /// <returns> int -&lt; 0 wenn die Methode keine Bestandsdaten ermitteln konnte,
        ///                     = 1 wenn der Vorgang abgebrochen wurde (bei Wait-Form) </returns>
        public int sichereBestand(DateTime dtDatum, AI_WaitForm wait)
            {
            // Rebuilds the snapshot from scratch: all protocol and stock rows of this ID are
            // deleted before ARTDAT is read. It returns 0 on success, 1 when the user cancels, -1
            // on a file or write failure, and -2 when the complaint stock could not be added.
            if (!Persistent)
                return -1;
            //alten Bestand loeschen
            if (loescheProt() != DBCode.__r4success || loescheBestand() != DBCode.__r4success)
                return -1;
            // bAutoAzBest keeps the earlier AZ setting of WINVBEST for the finally block. It
            // starts as true because the file may never have been opened.
            bool bAutoAzBest = true;
            int iReturn = 0;
            try
                {
                if (null == m_ARTDAT)
                    m_ARTDAT = new DBDatei("ARTDAT");
                if (null == m_WINVBEST)
                    m_WINVBEST = new DBDatei("WINVBEST");
                if (m_ARTDAT.isValid() && m_WINVBEST.isValid())
                    {
                    m_WINVBEST.select("WINVBEST");
                    bAutoAzBest = m_WINVBEST.SetAutoAZ(false);
                    m_ARTDAT.select("ARTDAT");
                    // The bar counts every ARTDAT record, deleted and summary rows included, since
                    // stepIt runs once per loop pass.
                    if (wait != null)
                        {
                        wait.Minimum = 0;
                        wait.Maximum = m_ARTDAT.recCount();
                        wait.Step = 1;
                        wait.Value = 0;
                        }
                    // Text 104/1/1 from the text table is a format string that receives the number
                    // of distinct article numbers seen so far.
                    string strMeldText = DBCode.DBGetText(104, 1, 1);
                    int iCount = 0;
                    // ARTDAT rows whose FILIALE equals the settings' ARTDAT summary marker are
                    // skipped. schreibeBestandSatz builds the WINVBEST summary row under
                    // getSumZeiFIL itself by adding up the branch rows.
                    string strSumFilZei = m_Einstellungen.getSumZeiARTDAT();
                    string strLastIArtnr = null;
                    // Bestand korrigieren
                    m_ARTDAT.top();
                    while (!m_ARTDAT.eof())
                        {
                        if (!m_ARTDAT.deleted())
                            {
                            if (m_ARTDAT.GetStr("FILIALE") != strSumFilZei)
                                {
                                if (schreibeBestandSatz(m_ARTDAT, m_WINVBEST, m_Einstellungen) < 0)
                                    {
                                    iReturn = -1;
                                    break;
                                    }
                                // The counter advances only when IARTNR differs from the previous
                                // row, so consecutive branch rows of one article count once; rows
                                // A/1, A/2, B/1 show 1, 1, 2. Cancellation is checked only at such
                                // a change.
                                string strIArtNr = m_ARTDAT.GetStr("IARTNR");
                                if (strLastIArtnr == null || strLastIArtnr != strIArtNr)
                                    {
                                    strLastIArtnr = strIArtNr;
                                    if (wait != null)
                                        {
                                        wait.MeldText = string.Format(strMeldText, ++iCount);
                                        if (wait.Cancelled)
                                            {
                                            iReturn = 1;
                                            break;
                                            }
                                        }
                                    }
                                }
                            }
                        if (wait != null)
                            wait.stepIt();
                        m_ARTDAT.HISSkip();
                        }
                    // The complaint stock is added only when the ARTDAT pass finished without
                    // error or cancel. The stock date is written only when both steps succeeded,
                    // so BESTDATUM names the date the stock was built for.
                    if (iReturn == 0 && berechneReklamationen(dtDatum) != DBCode.__r4success)
                        iReturn = -2;
                    if (iReturn == 0)
                        setBestDatum(dtDatum);
                    }
                }
            finally
                {
                // Any non-zero result, cancel included, deletes the partly written stock rows
                // again. The protocol was already cleared at the start.
                if (iReturn != 0)
                    loescheBestand();
                if (null != m_WINVBEST && m_WINVBEST.isValid())
                    m_WINVBEST.SetAutoAZ(bAutoAzBest);
                }
            return iReturn;
            }

        /// <summary>
        /// <para>Korrigiert den vorhandenen Bestand mit seinem Protokoll.</para>
        /// </summary>
        /// <param name="dtNeuesBestDatum"> DateTime, auf dem sich der Bestand eingependelt haben soll. </param>
        /// <param name="wait"> AI_WaitForm, zeigt im Fortschrittsbalken, welcher Teil der Eintray aktuell evaluiert wird. </param>
        /// <returns> int &lt; 0 -> Bestand konnte nicht verändert werden. </returns>
        public int korrigiereBestand(DateTime dtNeuesBestDatum, AI_WaitForm wait)
            {
            // Needs a stored record and a real date not after today. MinValue and MaxValue are
            // refused, since they mean empty elsewhere in this class. Asking for the current stock
            // date returns 0 at once. Returns -2 for bad input, -1 when WINVBEST or WINVBPRT
            // cannot be opened, otherwise the first non-zero code of the passes.
            if (!istPersistent())
                return -2;
            if (dtNeuesBestDatum == DateTime.MaxValue ||
                dtNeuesBestDatum == DateTime.MinValue ||
                dtNeuesBestDatum > DateTime.Today)
                return -2;
            // dtBisher is the date the stock currently reflects; each pass works on the span
            // between it and the new date.
            DateTime dtBisher = getBestDatum();
            if (dtBisher == dtNeuesBestDatum)
                return 0;
            if (null != wait)
                {
                // stepIt runs before the reconciliation pass (when that pass is enabled), before
                // sales and returns, corrections and transfers, and before the new date is
                // written.
                wait.Maximum = 6;
                wait.Minimum = 0;
                wait.Value = 0;
                wait.Step = 1;
                wait.NachfrageAbbrechen = false;
                }
            bool bAzBestellungOld = true;
            bool bAzLagerbuchungOld = true;
            try
                {
                int iReturn = 0;
                //DB oeffnen
                if (null == m_WINVBEST)
                    m_WINVBEST = new DBDatei("WINVBEST");
                if (null == m_WINVBPRT)
                    m_WINVBPRT = new DBDatei("WINVBPRT");
                if (!m_WINVBEST.isValid() || !m_WINVBPRT.isValid())
                    return -1;
                m_WINVBEST.select("WINVBEST");
                m_WINVBPRT.select("WINVBPRT");
                // AZ writing is switched off on both files during the replay. finally restores
                // both settings, even after an early return.
                bAzBestellungOld = m_WINVBEST.SetAutoAZ(false);
                bAzLagerbuchungOld = m_WINVBPRT.SetAutoAZ(false);
                //aktuelle LfdNr fuer Protokoll ermitteln
                if (wait != null)
                    {
                    // DoEvents lets the wait form repaint between passes. The passes pump messages
                    // themselves only when they get true for bDoEvents, that is, when a wait form
                    // exists.
                    Application.DoEvents();
                    wait.MeldText = DBCode.DBGetText(104, 1, 13);
                    }
                // All protocol rows of one run share one running number. It is 1 for a snapshot
                // without protocol rows, otherwise one above the LFDNR of the row the lookup below
                // lands on.
                int iCurrLfdnrProt = 1;
                string strFStr = string.Format("{{0:D0{0}}}", m_WINVBPRT.GetFeldLen("ID"));
                string strSeek = string.Format(strFStr, getId());
                // strSeek is the padded ID, e.g. "000007" for ID 7 in a 6-wide field. The code
                // seeks the padded next ID "000008", steps back one record from where that seek
                // lands, and reads LFDNR there; plus one gives the new running number. If the
                // conversion fails, iId stays 1 before the increment.
                if (m_WINVBPRT.HISSeek(strSeek) == DBCode.__r4success)
                    {
                    //loetzle Lfd-Nr holen
                    int iId = 1;
                    try
                        {
                        iId = Convert.ToInt32(strSeek);
                        }
                    catch (Exception)
                        { }
                    iId++;
                    string strSeekRumpf = string.Format(strFStr, iId);
                    m_WINVBPRT.HISSeek(strSeekRumpf);
                    m_WINVBPRT.HISSkip(-1);
                    iCurrLfdnrProt = m_WINVBPRT.GetInt("LFDNR") + 1;
                    }
                //alle verwertbaren Umlagerungen, Reklamationen, Bestandkorrekturen, Verkaeufe und Ruecknahmen im Durchlauf berechnen
                iReturn = korrigiereUmWareneingang(dtBisher, dtNeuesBestDatum, iCurrLfdnrProt, wait != null);
                // The receipt pass has just run. Each following pass runs only while iReturn is 0,
                // so the first failing pass stops the rest. The target/actual pass runs only when
                // the system memory flag P_VFRANKKG is set; otherwise it is skipped and the next
                // pass runs.
                if (iReturn == 0 && TaldeVik.DBMem.GetMemBool("SYSTEM.MEM", "P_VFRANKKG"))
                    {
                    if (null != wait)
                        {
                        Application.DoEvents();
                        wait.stepIt();
                        wait.MeldText = DBCode.DBGetText(104, 1, 28);
                        }
                    iReturn = korrigiereSollIstAbgleich(dtBisher, dtNeuesBestDatum, iCurrLfdnrProt, wait != null);
                    }
                if (iReturn == 0)
                    {
                    //Datum bis zum Bestand umlagern
                    if (null != wait)
                        {
                        Application.DoEvents();
                        wait.stepIt();
                        wait.MeldText = DBCode.DBGetText(104, 1, 14);
                        }
                    iReturn = korrigiereUmVerkRckn(dtBisher, dtNeuesBestDatum, iCurrLfdnrProt, wait != null);
                    }
                if (iReturn == 0)
                    {
                    if (null != wait)
                        {
                        Application.DoEvents();
                        wait.stepIt();
                        wait.MeldText = DBCode.DBGetText(104, 1, 15);
                        }
                    iReturn = korrigiereUmBestKorr(dtBisher, dtNeuesBestDatum, iCurrLfdnrProt, wait != null);
                    }
                if (iReturn == 0)
                    {
                    if (null != wait)
                        {
                        Application.DoEvents();
                        wait.stepIt();
                        wait.MeldText = DBCode.DBGetText(104, 1, 16);
                        }
                    iReturn = korrigiereUmWV(dtBisher, dtNeuesBestDatum, iCurrLfdnrProt, wait != null);
                    }
                if (iReturn == 0)
                    {
                    //neues Datum in LBST
                    if (null != wait)
                        {
                        Application.DoEvents();
                        wait.stepIt();
                        }
                    // The new date is written only after every pass returned 0, so a failed run
                    // keeps the old BESTDATUM.
                    setBestDatum(dtNeuesBestDatum);
                    }
                return iReturn;
                }
            finally
                {
                // Both handles exist here: the -2 returns happen before the try block, and inside
                // it the files are created before any return.
                m_WINVBEST.SetAutoAZ(bAzBestellungOld);
                m_WINVBPRT.SetAutoAZ(bAzLagerbuchungOld);
                }
            }

        /// <summary>
        /// <para>Kopiert einen Bestand samt Index und Protokollen.</para>
        /// <para>Wird ein Fehler erkannt, so wird das neue Bestandsobjekt wieder gelöscht.</para>
        /// </summary>
        /// <param name="iID"> Id des zu kopierenden Bestands </param>
        /// <returns> <0 -> Fehler, >0 -> Neue Id </returns>
        public static long kopiereBestand(int iID)
            {
            // Loads the source by ID into a temporary instance and delegates to the instance
            // overload. The temporary is disposed afterwards, and the int result is widened to
            // long.
            using (AI_InvBewBestand invbestvv = new AI_InvBewBestand(iID))
                {
                return kopiereBestand(invbestvv);
                }
            }

        /// <summary>
        /// <para>Kopiert einen Bestand samt Index und Protokollen.</para>
        /// <para>Wird ein Fehler erkannt, so wird das neue Bestandsobjekt wieder gelöscht.</para>
        /// </summary>
        /// <param name="invbest">der zu kopierende Bestand</param>
        /// <returns> <0 -> Fehler, >0 -> Neue Id </returns>
        public static int kopiereBestand(AI_InvBewBestand invbest)
            {
            using (AI_InvBewBestand invbestNeu = new AI_InvBewBestand())
                {
                // The new header is inserted first and then locked through sperre. If either step
                // gives 0, the method returns 0 instead of an ID. Because the lock is per process,
                // an existing lock on another snapshot also lets sperre succeed.
                int iNewId = invbestNeu.insert();
                if (iNewId > 0)
                    {
                    if (!invbestNeu.sperre())
                        iNewId = 0;
                    else
                        {
                        //Namen setzen
                        string strOld = invbest.getName().Trim();
                        string strNew = String.Copy(strOld);
                        // A copy name is the source name cut to 17 characters plus "_NN". NN runs
                        // from 02 to 99, and the first name that istNameFrei reports free is
                        // taken: "Herbst" becomes "Herbst_02", or "Herbst_03" if that is taken. If
                        // none of the 98 candidates is free, the "_99" form is used.
                        if (strNew.Length > 17)
                            strNew = strNew.Substring(0, 17);
                        string strNeu = null;
                        for (int i = 2; i < 100 && strNeu == null; i++)
                            {
                            string strName = String.Format("{0}_{1:D02}", strNew, i);
                            int iId = 0;
                            // istNameFrei scans the whole header file for each candidate, so
                            // choosing a name can take up to 98 full scans.
                            if (istNameFrei(strName, ref iId))
                                strNeu = strName;
                            }
                        if (strNeu == null)
                            strNeu = string.Format("{0}_99", strNew);
                        invbestNeu.setName(strNeu);
                        // The description comes from text-table entry 26/2/1, filled with the old
                        // name and today's date in short date format.
                        invbestNeu.setText(DBCode.DBGetText(26, 2, 1, strOld,
                            DateTime.Today.ToString("d")));
                        // Stock date and start date are taken over unchanged, so the copy
                        // describes the same point in time as its source.
                        invbestNeu.setBestDatum(invbest.getBestDatum());
                        invbestNeu.setBestDatumStart(invbest.getBestDatumStart());
                        //Bestand kopieren
                        try
                            {
                            // Two handles on WINVBEST are used: one walks the source rows while
                            // the other appends the copies, so appending does not move the reading
                            // cursor.
                            DBDatei WINVBEST = null;
                            DBDatei WINVBEST_TMP = null;
                            try
                                {
                                WINVBEST = new DBDatei("WINVBEST");
                                WINVBEST_TMP = new DBDatei("WINVBEST");
                                if (!WINVBEST.isValid() || !WINVBEST_TMP.isValid())
                                    iNewId = 0;
                                else
                                    {
                                    WINVBEST.select("WINVBEST");
                                    WINVBEST_TMP.select("WINVBEST");
                                    int iOldId = invbest.getId();
                                    string strFStr = String.Format("{{0:D0{0}}}", WINVBEST.GetFeldLen("ID"));
                                    string strSeeked = String.Format(strFStr, iNewId);
                                    // The walk starts at the first row with the old padded ID and
                                    // stops at the first row with another ID.
                                    WINVBEST.HISSeek(String.Format(strFStr, iOldId));
                                    while (!WINVBEST.eof())
                                        {
                                        if (WINVBEST.GetInt("ID") != iOldId)
                                            break;
                                        // A failed copy sets iNewId to 0 and ends the loop. The
                                        // finally block closes and disposes both handles on every
                                        // path.
                                        if (WINVBEST_TMP.copyRecord(WINVBEST) != DBCode.__r4success)
                                            {
                                            iNewId = 0;
                                            break;
                                            }
                                        // Put replaces the copied old ID with the new padded ID,
                                        // and unlock then releases the appended copy.
                                        WINVBEST_TMP.Put("ID", strSeeked);
                                        WINVBEST_TMP.unlock();
                                        WINVBEST.HISSkip();
                                        }
                                    }
                                }
                            finally
                                {
                                if (null != WINVBEST)
                                    {
                                    if (WINVBEST.isValid())
                                        WINVBEST.close();
                                    WINVBEST.Dispose();
                                    }
                                if (null != WINVBEST_TMP)
                                    {
                                    if (WINVBEST_TMP.isValid())
                                        WINVBEST_TMP.close();
                                    WINVBEST_TMP.Dispose();
                                    }
                                }
                            //Protokoll kopieren
                            DBDatei WINVBPRT = null;
                            // Protocol rows are copied with the same two-handle scheme. This part
                            // runs even after a failed stock copy, but the result then stays 0.
                            DBDatei WINVBPRT_TMP = null;
                            try
                                {
                                WINVBPRT = new DBDatei("WINVBPRT");
                                WINVBPRT_TMP = new DBDatei("WINVBPRT");
                                if (!WINVBPRT.isValid() || !WINVBPRT_TMP.isValid())
                                    iNewId = 0;
                                else
                                    {
                                    WINVBPRT.select("WINVBPRT");
                                    WINVBPRT_TMP.select("WINVBPRT");
                                    int iOldId = invbest.getId();
                                    string strFStr = String.Format("{{0:D0{0}}}", WINVBPRT.GetFeldLen("ID"));
                                    string strSeeked = String.Format(strFStr, iNewId);
                                    WINVBPRT.HISSeek(String.Format(strFStr, iOldId));
                                    while (!WINVBPRT.eof())
                                        {
                                        if (WINVBPRT.GetInt("ID") != iOldId)
                                            break;
                                        if (WINVBPRT_TMP.copyRecord(WINVBPRT) != DBCode.__r4success)
                                            {
                                            iNewId = 0;
                                            break;
                                            }
                                        WINVBPRT_TMP.Put("ID", strSeeked);
                                        WINVBPRT_TMP.unlock();
                                        WINVBPRT.HISSkip();
                                        }
                                    }
                                }
                            finally
                                {
                                if (null != WINVBPRT)
                                    {
                                    if (WINVBPRT.isValid())
                                        WINVBPRT.close();
                                    WINVBPRT.Dispose();
                                    }
                                if (null != WINVBPRT_TMP)
                                    {
                                    if (WINVBPRT_TMP.isValid())
                                        WINVBPRT_TMP.close();
                                    WINVBPRT_TMP.Dispose();
                                    }
                                }
                            }
                        catch (HisExc.HISException)
                            {
                            // A HISException from the database layer during either copy counts as
                            // failure.
                            iNewId = 0;
                            }
                        // The lock is released first. With iNewId at 0 or below, loesche then
                        // removes the new header together with any rows already copied under its
                        // ID.
                        invbestNeu.entsperre();
                        }
                    if (iNewId <= 0)
                        invbestNeu.loesche();
                    }
                return iNewId;
                }
            }

        /// <summary>
        /// <para>Sucht den Datensatz in der Datenbank auf, auf den diese Instanz zeigt.</para>
        /// <para>In dem Fall, das die Datenbank-Datei noch nicht geöffnet wurde, wird diese geöffnet. </para>
        /// </summary>
        /// <param name="bForceIt"> true -> Der Suchzeiger wird ungeachtet seines aktuellen Zustands neu gesucht. </param>
        /// <returns> r4success -> wenn alles geklappt hat. </returns>
        protected int seekIt(bool bForceIt)
            {
            // Returns -1 for an ID of 0 or below, and opens the file on demand. The index is
            // selected and the padded ID hard-sought only when the file had to be opened or
            // bForceIt is set. Otherwise success is returned without moving, so getters without
            // refresh and all setters depend on nothing else having moved m_WINVBLST.
            bool bOpened = false;
            int rc = DBCode.__r4success;
            if (m_iId <= 0)
                return -1;
            if (m_WINVBLST == null)
                m_WINVBLST = new DBDatei();
            if (!m_WINVBLST.isValid())
                {
                rc = m_WINVBLST.OpenDatei("WINVBLST");
                if (rc == DBCode.__r4success)
                    bOpened = true;
                else
                    return rc;
                }
            if (!m_WINVBLST.isValid())
                return -1;
            if (bOpened | bForceIt)
                {
                rc = m_WINVBLST.select("WINVBLST");
                if (rc != DBCode.__r4success)
                    return rc;
                string strFStr = String.Format("{{0:D0{0}}}", m_WINVBLST.GetFeldLen("ID"));
                rc = m_WINVBLST.HISHartSeek(String.Format(strFStr, m_iId));
                }
            return rc;
            }

        #region intern methods

        /// <summary>
        /// <para>Holt die nächste unbesitzte ID aus der Datenbank raus.</para>
        /// </summary>
        /// <returns> >=0 -> ID </returns>
        protected int getNextID()
            {
            // Works on its own handle, closed and disposed at the end. The new key is one above
            // the ID of the last row in index order. An empty file, a failed bottom, or a deleted
            // last row gives 1.
            int iReturn = 0;
            DBDatei WINVBLST = new DBDatei("WINVBLST");
            if (!WINVBLST.isValid())
                return 0;
            WINVBLST.select("WINVBLST");
            //der neue Schluesselwert ist der erste Eintrag am Ende der DB
            if (WINVBLST.bottom() != DBCode.__r4success ||
                WINVBLST.deleted())
                iReturn = 1;
            else
                {
                string strLetzterEintrag = WINVBLST.GetStr("ID");
                // A blank ID on the last row leaves the result at 0, which insert treats as
                // failure.
                if (strLetzterEintrag.Trim() != String.Empty)
                    {
                    // iMax is the largest value the field can hold, 10 to the power of its width
                    // minus 1, e.g. 999999 for width 6. Past it, the index is scanned from the top
                    // for the first gap: IDs 1, 2, 3, 5 give 4.
                    int iMax = Convert.ToInt32(Math.Pow(10, WINVBLST.GetFeldLen("ID")) - 1);
                    iReturn = Convert.ToInt32(strLetzterEintrag) + 1;
                    if (iReturn > iMax)
                        {
                        //Liste am Anfang durchsuchen
                        WINVBLST.HISTop();
                        if (!WINVBLST.eof())
                            {
                            int iAktEintrag = 0;
                            int iVorgaenger = 0;
                            do
                                {
                                iAktEintrag = Convert.ToInt32(WINVBLST.GetStr("ID"));
                                // iVorgaenger starts at 0, so a first ID above 1 yields 1.
                                if (iAktEintrag > iVorgaenger + 1)
                                    {
                                    iReturn = iVorgaenger + 1;
                                    break;
                                    }
                                else
                                    iVorgaenger = iAktEintrag;
                                WINVBLST.HISSkip();
                                }
                            while (!WINVBLST.eof());
                            }
                        }
                    }
                }
            WINVBLST.close();
            WINVBLST.Dispose();
            return iReturn;
            }

        /// <summary>
        /// <para>Liest den Bestand eines Artikels.</para>
        /// <para>Der aktuelle Index der ARTDAT muß vorher gesetzt werden.</para>
        /// </summary>
        /// <param name="ARTDAT"> Die ARTDAT-Datei, aus der der Bestand gelesen werden soll. </param>
        /// <param name="vBest"> int[] muss vorher instantiert worden sein </param>
        /// <returns> true -> es existieren Bestände ungleich Null. </returns>
        protected bool getBestand(DBDatei ARTDAT, int[] vBest)
            {
            // Reads BGR1 to BGRn, n being the array length, into vBest and reports whether any
            // size is non-zero. Sizes 0, 2, 0 give true with vBest = {0, 2, 0}. Every slot is
            // overwritten, so one array can be reused between articles.
            bool bRet = false;
            for (int iCount = 0; iCount < vBest.Length; iCount++)
                {
                vBest[iCount] = ARTDAT.GetInt(string.Format("BGR{0}", (iCount + 1)));
                if (vBest[iCount] != 0)
                    bRet = true;
                }
            return bRet;
            }

        /// <summary>
        /// Schreibt einen Bestandssatz mit ARTNR und FILIALE in die
        /// Bestand-Datei. Der Parameter lOperation gibt für jeden Bestand an, ob
        /// der Bestand addiert oder subtrahiert oder neu geschrieben wird. Die ARTDAT-Datei
        /// muss auf einen gültigen Satz stehen.
        /// </summary>
        /// <param name="ARTDAT"> Die ARTDAT-Datei, aus der der Bestand gelesen werden soll. </param>
        /// <param name="WINVBEST"> Die WINVBEST-Datei, in der der Bestand geschrieben werden soll. </param>
        /// <param name="einstell"> AI_Einstellungen.  </param>
        /// <returns> int -&lt; 0 wenn die Methode einen Bestand nicht korrekt schreiben konnte. </returns>
        protected int schreibeBestandSatz(DBDatei ARTDAT, DBDatei WINVBEST, AI_Einstellungen einstell)
            {
            // Returns 1 after writing, 0 when the article is skipped, and -1 when a row cannot be
            // appended or locked.
            string IArtNr = ARTDAT.GetStr("IARTNR");
            string Filiale = ARTDAT.GetStr("FILIALE");
            //Es gibt leere Eintraege ohne Eintrag vor ARTNR, die m.E. mit der Ruecknahme
            //nichts zu tun haben (diesen Eintrag eher bei Reklamation verorten)!';
            for (int iTempi = 0; iTempi < IArtNr.Length; iTempi++)
                {
                // An IARTNR that contains any character other than a decimal digit is skipped with
                // result 0.
                if (!char.IsDigit(IArtNr, iTempi))
                    return 0;
                }
            // One slot per size up to getMaxGroesse. An article whose sizes are all zero writes
            // nothing and returns 0.
            int iMaxKaliber = einstell.getMaxGroesse();
            int[] iTempBestand = new int[iMaxKaliber]; ;
            if (!getBestand(ARTDAT, iTempBestand))
                return 0;
            // The branch row comes first: ID, article, branch and every non-zero size go into a
            // newly appended WINVBEST row, and zero sizes stay empty.
            if (WINVBEST.NeuAppend() != DBCode.__r4success)
                return -1;
            string strFStr = string.Format("{{0:D0{0}}}", WINVBEST.GetFeldLen("ID"));
            string strID = string.Format(strFStr, m_iId);
            WINVBEST.Put("ID", strID);
            WINVBEST.Put("IARTNR", IArtNr);
            WINVBEST.Put("FILIALE", Filiale);
            for (int j = 1; j <= iMaxKaliber; j++)
                {
                if (iTempBestand[j - 1] != 0)
                    WINVBEST.Put(string.Format("BGR{0}", j), iTempBestand[j - 1]);
                }
            WINVBEST.SchreibeAZ();
            //neuer Bestand nach Umstellung
            int iRec = WINVBEST.recNo();
            bool bNewEntry = false;
            // The summary row has the key ID + IARTNR + getSumZeiFIL(). It is created on first use
            // and reused afterwards, so once ARTDAT has been read it holds the sum of all branch
            // rows of the article.
            if (WINVBEST.HISSeek(strID + IArtNr + einstell.getSumZeiFIL()) != DBCode.__r4success)
                {
                if (WINVBEST.NeuAppend() != DBCode.__r4success)
                    {
                    if (iRec > 0)
                        {
                        if (WINVBEST.go(iRec) == DBCode.__r4success)
                            {
                            if (WINVBEST.HISLock())
                                WINVBEST.LoeschSatz();
                            }
                        }
                    return -1;
                    }
                bNewEntry = true;
                WINVBEST.Put("ID", strID);
                WINVBEST.Put("IARTNR", IArtNr);
                WINVBEST.Put("FILIALE", einstell.getSumZeiFIL());
                }
            // A freshly appended row is written directly; an existing summary row must be locked
            // before its sizes change.
            if (!bNewEntry && !WINVBEST.HISLock())
                {
                if (iRec > 0)
                    {
                    if (WINVBEST.go(iRec) == DBCode.__r4success)
                        {
                        if (WINVBEST.HISLock())
                            WINVBEST.LoeschSatz();
                        }
                    }
                return -1;
                }
            for (int iSize = 1; iSize <= iMaxKaliber; iSize++)
                {
                if (iTempBestand[iSize - 1] != 0)
                    {
                    string strSize = string.Format("BGR{0}", iSize);
                    if (bNewEntry)
                        WINVBEST.Put(strSize, iTempBestand[iSize - 1]);
                    else
                        {
                        // An existing sum is raised by the branch quantity, and a result of zero
                        // or less is stored as an empty field. Summary 5 plus branch 3 writes 8;
                        // summary 1 plus branch -2 gives -1, and the field is left empty.
                        int iNewBest = iTempBestand[iSize - 1] + WINVBEST.GetInt(strSize);
                        if (iNewBest > 0)
                            WINVBEST.Put(strSize, iNewBest);
                        else
                            WINVBEST.Put(strSize, "");
                        }
                    }
                }
            WINVBEST.SchreibeAZ();
            WINVBEST.unlock();
            return 1;
            }

        /// <summary>
        /// <para>Löscht einen Bestand anhand einer Id.</para>
        /// </summary>
        /// <returns> r4success, EOF() -> Alles OK. </returns>
        protected int loescheBestand()
            {
            // Deletes all WINVBEST rows of this ID. Before each delete the record number of the
            // next row is fetched and the cursor sent back, so the walk goes on from a saved
            // position rather than stepping from a deleted row. Rows that cannot be locked stay,
            // and the result is still success. -1 comes only for a non-stored object or a file
            // that cannot be opened.
            if (!Persistent)
                return -1;
            if (null == m_WINVBEST)
                m_WINVBEST = new DBDatei("WINVBEST");
            if (!m_WINVBEST.isValid())
                return -1;
            int iReturn = DBCode.__r4success;
            m_WINVBEST.select("WINVBEST");
            int iSeeked = getId();
            string strFStr = String.Format("{{0:D0{0}}}", m_WINVBEST.GetFeldLen("ID"));
            m_WINVBEST.HISSeek(String.Format(strFStr, iSeeked));
            while (!m_WINVBEST.eof())
                {
                if (m_WINVBEST.GetInt("ID") != iSeeked)
                    break;
                int iEntryNr = m_WINVBEST.recNo();
                int iNextRec = 0;
                if (m_WINVBEST.HISSkip() == DBCode.__r4success)
                    iNextRec = m_WINVBEST.recNo();
                m_WINVBEST.go(iEntryNr);
                if (m_WINVBEST.HISLock())
                    {
                    m_WINVBEST.LoeschSatz();
                    m_WINVBEST.unlock();
                    }
                // iNextRec stays 0 when HISSkip finds no further row, which ends the loop after
                // the last row.
                if (iNextRec <= 0)
                    break;
                m_WINVBEST.go(iNextRec);
                }
            return iReturn;
            }

        /// <summary>
        /// <para>Löscht einen Eintrag in WINVBPRT anhand einer Id.</para>
        /// </summary>
        /// <returns> r4success, EOF() -> Alles OK. </returns>
        protected int loescheProt()
            {
            // Same walk and return rules as loescheBestand, applied to the protocol rows of this
            // ID in WINVBPRT.
            if (!Persistent)
                return -1;
            if (null == m_WINVBPRT)
                m_WINVBPRT = new DBDatei("WINVBPRT");
            if (!m_WINVBPRT.isValid())
                return -1;
            int iReturn = DBCode.__r4success;
            m_WINVBPRT.select("WINVBPRT");
            int iSeeked = getId();
            string strFStr = String.Format("{{0:D0{0}}}", m_WINVBPRT.GetFeldLen("ID"));
            m_WINVBPRT.HISSeek(String.Format(strFStr, iSeeked));
            while (!m_WINVBPRT.eof())
                {
                if (m_WINVBPRT.GetInt("ID") != iSeeked)
                    break;
                int iEntryNr = m_WINVBPRT.recNo();
                int iNextRec = 0;
                if (m_WINVBPRT.HISSkip() == DBCode.__r4success)
                    iNextRec = m_WINVBPRT.recNo();
                m_WINVBPRT.go(iEntryNr);
                if (m_WINVBPRT.HISLock())
                    {
                    m_WINVBPRT.LoeschSatz();
                    m_WINVBPRT.unlock();
                    }
                if (iNextRec <= 0)
                    break;
                m_WINVBPRT.go(iNextRec);
                }
            return iReturn;
            }

        /// <summary>
        /// <para>Berücksichtigt die Umlagerungsbewegungen.</para>
        /// </summary>
        /// <param name="dtAltesBestDatum"> DateTime, Früheres Bestandsdatum </param>
        /// <param name="dtNeuesBestDatum"> DateTime, Neueres Bestandsdatum </param>
        /// <param name="iLfdNrProt"> LfdNr für Protokolleintrag </param>
        /// <param name="bDoEvents"> auf true setzen, wenn Application.DoEvents() benutzt werden soll. </param>
        /// <returns> int &lt; -1 -> Fehler beim Abgleich. </returns>
        protected int korrigiereUmWareneingang(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum,
            int iLfdNrProt, bool bDoEvents)
            {
            // Replays goods receipts from ART_EING whose receipt date lies in the window between
            // the old and the new stock date. Moving forward adds them to the stock, moving back
            // subtracts them. The result is -1 only when ART_EING cannot be opened.
            string strIArtDummy = "";
            // Tabellen: ART_EING
            // Tabelle öffnen
            if (null == m_ART_EING)
                m_ART_EING = new DBDatei("ART_EING");
            if (!m_ART_EING.isValid())
                return -1;
            //Da leer, nichts tun
            if (dtAltesBestDatum == dtNeuesBestDatum)
                return 0;
            bool bAddieren = dtAltesBestDatum < dtNeuesBestDatum;
            m_ART_EING.select("EING_DAT");
            DateTime dtMinimumDate; //der kleinere Wert des Datumspaares
            DateTime dtMaximumDate; //der größere Wert des Datumspaares
            // The window leaves out the lower date and includes the upper one. Going from D to D+5
            // covers D+1 to D+5, and going back from D+5 to D undoes the same days, so a round
            // trip restores the stock.
            if (dtAltesBestDatum < dtNeuesBestDatum)
                {
                dtMinimumDate = dtAltesBestDatum.AddDays(1);
                dtMaximumDate = dtNeuesBestDatum;
                }
            else
                {
                dtMinimumDate = dtNeuesBestDatum.AddDays(1);
                dtMaximumDate = dtAltesBestDatum;
                }
            // strDatum1 is the window start as eight digits (year, month, day), the date part of
            // the EING_DAT key.
            string strDatum1 = string.Format("{0:D04}{1:D02}{2:D02}",
                dtMinimumDate.Year, dtMinimumDate.Month, dtMinimumDate.Day); //Ausgangspunkt des Zählens in ART_EING
            int iMaxKaliber = m_Einstellungen.getMaxGroesse();
            // The EING_DAT index is walked article by article. The first article comes from the
            // top row, and each article is entered by seeking IARTNR plus the window start, which
            // passes over its older receipts.
            m_ART_EING.HISTop();
            if (!m_ART_EING.eof())
                {
                strIArtDummy = m_ART_EING.GetStr("IARTNR");
                m_ART_EING.HISSeek(strIArtDummy + strDatum1);
                while (!m_ART_EING.eof())
                    {
                    // When the cursor reaches another article, that article is re-entered at the
                    // window start instead of reading its older rows.
                    if (m_ART_EING.GetStr("IARTNR") != strIArtDummy)
                        {
                        if (bDoEvents)
                            Application.DoEvents();
                        strIArtDummy = m_ART_EING.GetStr("IARTNR");
                        m_ART_EING.HISSeek(strIArtDummy + strDatum1);
                        continue;
                        }
                    DateTime dt = new DateTime(
                        m_ART_EING.GetInt("JAHR"),
                        m_ART_EING.GetInt("MONAT"),
                        m_ART_EING.GetInt("TAG"));
                    // A receipt after the window ends the article. The seek to the same article
                    // with a date 1000 years ahead lands past all its rows, on the next article,
                    // which the check above then re-enters at the window start.
                    if (dt > dtMaximumDate)
                        {
                        DateTime dtTmp = DateTime.Today.AddYears(1000);
                        string strDatumLimit = string.Format("{0:D04}{1:D02}{2:D02}",
                                        dtTmp.Year, dtTmp.Month, dtTmp.Day);
                        m_ART_EING.HISSeek(strIArtDummy + strDatumLimit);
                        continue;
                        }
                    DateTime dtStorno = m_ART_EING.GetDatum("STORNO");
                    // An empty STORNO date, read as MinValue or MaxValue, means the receipt
                    // stands; it is booked in the window direction.
                    if (dtStorno == DateTime.MinValue || dtStorno == DateTime.MaxValue)
                        {
                        // The BGR quantities of the receipt are copied per size; += into a fresh
                        // array is a plain copy.
                        int[] iBestandWE = new int[iMaxKaliber];
                        for (int iCount = 0; iCount < iBestandWE.Length; iCount++)
                            iBestandWE[iCount] += m_ART_EING.GetInt(string.Format("BGR{0}", (iCount + 1)));
                        DateTime dtTmp = new DateTime(dt.Year, dt.Month, dt.Day, 0, 0, 0);
                        // EING_ZEIT is read as compact hhmmss: "1435" adds 14 hours and 35
                        // minutes, and "143512" adds 12 seconds more. A part that fails to convert
                        // is skipped and stays zero, so a bad time does not stop the pass.
                        string strEingZeit = m_ART_EING.GetTrim("EING_ZEIT");
                        if (strEingZeit.Length >= 2)
                            {
                            try
                                {
                                dtTmp = dtTmp.AddHours(Convert.ToInt32(strEingZeit.Substring(0, 2)));
                                }
                            catch (Exception)
                                {
                                }
                            }
                        if (strEingZeit.Length >= 4)
                            {
                            try
                                {
                                dtTmp = dtTmp.AddMinutes(Convert.ToInt32(strEingZeit.Substring(2, 2)));
                                }
                            catch (Exception)
                                {
                                }
                            }
                        if (strEingZeit.Length >= 6)
                            {
                            try
                                {
                                dtTmp = dtTmp.AddSeconds(Convert.ToInt32(strEingZeit.Substring(4, 2)));
                                }
                            catch (Exception)
                                {
                                }
                            }
                        korrigiereBestandSatz(bAddieren, strIArtDummy,
                            m_ART_EING.GetStr("FILIALE"), iBestandWE, iLfdNrProt,
                            VorgangWareneingang, dtTmp,
                            m_ART_EING.GetStr("REF_ID"));
                        }
                    else if (dtNeuesBestDatum < dtAltesBestDatum)
                        {
                        //Storno entfernen
                        if (dtStorno > dtAltesBestDatum)
                            {
                            // Cancelled receipts are booked only when moving back and only if
                            // cancelled after the old stock date; they are then subtracted, since
                            // bAddieren is false. Cancelled receipts are otherwise passed over.
                            int[] iBestandWE = new int[iMaxKaliber];
                            for (int iCount = 0; iCount < iBestandWE.Length; iCount++)
                                iBestandWE[iCount] += m_ART_EING.GetInt(string.Format("BGR{0}", (iCount + 1)));
                            DateTime dtTmp = new DateTime(dt.Year, dt.Month, dt.Day, 0, 0, 0);
                            string strEingZeit = m_ART_EING.GetTrim("EING_ZEIT");
                            if (strEingZeit.Length >= 2)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddHours(Convert.ToInt32(strEingZeit.Substring(0, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strEingZeit.Length >= 4)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddMinutes(Convert.ToInt32(strEingZeit.Substring(2, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strEingZeit.Length >= 6)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddSeconds(Convert.ToInt32(strEingZeit.Substring(4, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            korrigiereBestandSatz(bAddieren, strIArtDummy,
                                m_ART_EING.GetStr("FILIALE"), iBestandWE, iLfdNrProt,
                                VorgangWareneingang, dtTmp,
                                m_ART_EING.GetStr("REF_ID"));
                            }
                        }
                    m_ART_EING.HISSkip();
                    }
                }
            return 0;
            }

        /// <summary>
        /// <para>Berücksichtigt die Verkaufs- und Rücknahmebewegungen.</para>
        /// </summary>
        /// <param name="dtAltesBestDatum"> DateTime, Früheres Bestandsdatum </param>
        /// <param name="dtNeuesBestDatum"> DateTime, Neueres Bestandsdatum </param>
        /// <param name="iLfdNr"> LfdNr für den letzten Protokolleintrag </param>
        /// <param name="bDoEvents"> auf true setzen, wenn Application.DoEvents() benutzt werden soll. </param>
        /// <returns> int &lt; -1 -> Fehler beim Abgleich. </returns>
        protected int korrigiereUmVerkRckn(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum, int iLfdNr, bool bDoEvents)
            {
            //Die nicht erfassten Bewegungen erfassen
            if (dtAltesBestDatum == dtNeuesBestDatum)
                return 0;
            //Open VERKDAT
            if (m_VERKAUF == null)
                m_VERKAUF = new DBDatei("VERKAUF");
            // Replays sales from VERKAUF (index VERKDAT) and returns from RCKNAHME (index RCKDAT),
            // each booked as one piece of one size. Both indexes are sought with the bare
            // eight-digit window start, and each walk ends at the first row past the window.
            if (m_RCKNAHME == null)
                m_RCKNAHME = new DBDatei("RCKNAHME");
            if (!m_VERKAUF.isValid() || !m_RCKNAHME.isValid())
                return -1;
            m_VERKAUF.select("VERKDAT");
            m_RCKNAHME.select("RCKDAT");
            DateTime dtMinimumDate; //der kleinere Wert des Datumspaares
            DateTime dtMaximumDate; //der größere Wert des Datumspaares
            if (dtAltesBestDatum < dtNeuesBestDatum)
                {
                dtMinimumDate = dtAltesBestDatum.AddDays(1);
                dtMaximumDate = dtNeuesBestDatum;
                }
            else
                {
                dtMinimumDate = dtNeuesBestDatum.AddDays(1);
                dtMaximumDate = dtAltesBestDatum;
                }
            string strDatum1 = string.Format("{0:D04}{1:D02}{2:D02}",
                dtMinimumDate.Year, dtMinimumDate.Month, dtMinimumDate.Day); //Ausgangspunkt des Zählens
            int iMaxKaliber = m_Einstellungen.getMaxGroesse();
            // Signs differ between the two walks. Going forward from D to D+5, a sale in the
            // window takes one piece off and a return adds one. Going back, sales are added again
            // and returns are taken off.
            bool bAddieren = dtAltesBestDatum > dtNeuesBestDatum;
            int[] iBestandVK = new int[iMaxKaliber];
            m_VERKAUF.HISSeek(strDatum1);
            while (!m_VERKAUF.eof())
                {
                DateTime dtVk = new DateTime(
                    m_VERKAUF.GetInt("JAHR"),
                    m_VERKAUF.GetInt("MONAT"),
                    m_VERKAUF.GetInt("TAG"));
                if (dtVk > dtMaximumDate)
                    break;
                // Rows with IARTNR 0 are left out. Each sale is one piece: the array is cleared,
                // then slot GROESSE-1 is set to 1, so GROESSE 3 gives {0, 0, 1, 0, ...}.
                if (m_VERKAUF.GetInt("IARTNR") != 0)
                    {
                    for (int i = 0; i < iBestandVK.Length; i++)
                        iBestandVK[i] = 0;
                    iBestandVK[m_VERKAUF.GetInt("GROESSE") - 1] += 1;
                    DateTime dtTmp = new DateTime(
                        dtVk.Year, dtVk.Month, dtVk.Day, 0, 0, 0);
                    // ZEIT is read as hh:mm, hours from offset 0 and minutes from offset 3, so
                    // "09:45" gives 9 h 45 min; seconds are not read.
                    string strZeit = m_VERKAUF.GetTrim("ZEIT");
                    if (strZeit.Length >= 2)
                        {
                        try
                            {
                            dtTmp = dtTmp.AddHours(Convert.ToInt32(strZeit.Substring(0, 2)));
                            }
                        catch (Exception)
                            {
                            }
                        }
                    if (strZeit.Length >= 5)
                        {
                        try
                            {
                            dtTmp = dtTmp.AddMinutes(Convert.ToInt32(strZeit.Substring(3, 2)));
                            }
                        catch (Exception)
                            {
                            }
                        }
                    // Sales are booked with code VK and the trimmed sale ID as protocol reference.
                    korrigiereBestandSatz(bAddieren,
                        m_VERKAUF.GetStr("IARTNR"),
                        m_VERKAUF.GetStr("FILIALE"),
                        iBestandVK, iLfdNr, VorgangVerkauf, dtTmp,
                        m_VERKAUF.GetTrim("ID"));
                    }
                m_VERKAUF.HISSkip();
                if (bDoEvents)
                    Application.DoEvents();
                }
            bAddieren = dtAltesBestDatum < dtNeuesBestDatum;
            int[] iBestandRckn = new int[iMaxKaliber];
            m_RCKNAHME.HISSeek(strDatum1);
            while (!m_RCKNAHME.eof())
                {
                DateTime dtRckn = new DateTime(
                    m_RCKNAHME.GetInt("JAHR"),
                    m_RCKNAHME.GetInt("MONAT"),
                    m_RCKNAHME.GetInt("TAG"));
                if (dtRckn > dtMaximumDate)
                    break;
                if (m_RCKNAHME.GetInt("IARTNR") != 0)
                    {
                    for (int i = 0; i < iBestandRckn.Length; i++)
                        iBestandRckn[i] = 0;
                    iBestandRckn[m_RCKNAHME.GetInt("GROESSE") - 1] += 1;
                    // A return is booked to the branch in RUECKFIL when that field is set,
                    // otherwise to FILIALE; that value is passed to korrigiereBestandSatz as the
                    // branch.
                    string strIArtNr = m_RCKNAHME.GetTrim("RUECKFIL");
                    if (strIArtNr == string.Empty)
                        strIArtNr = m_RCKNAHME.GetStr("FILIALE");
                    DateTime dtTmp = new DateTime(
                        dtRckn.Year, dtRckn.Month, dtRckn.Day, 0, 0, 0);
                    string strZeit = m_RCKNAHME.GetTrim("ZEIT");
                    if (strZeit.Length >= 2)
                        {
                        try
                            {
                            dtTmp = dtTmp.AddHours(Convert.ToInt32(strZeit.Substring(0, 2)));
                            }
                        catch (Exception)
                            {
                            }
                        }
                    if (strZeit.Length >= 5)
                        {
                        try
                            {
                            dtTmp = dtTmp.AddMinutes(Convert.ToInt32(strZeit.Substring(3, 2)));
                            }
                        catch (Exception)
                            {
                            }
                        }
                    korrigiereBestandSatz(bAddieren, m_RCKNAHME.GetStr("IARTNR"),
                        strIArtNr, iBestandRckn, iLfdNr, VorgangRchnahme, dtTmp,
                        m_RCKNAHME.GetTrim("ID"));
                    }
                m_RCKNAHME.HISSkip();
                if (bDoEvents)
                    Application.DoEvents();
                }
            return 0;
            }

        /// <summary>
        /// <para>Berücksichtigt die Bestandskorrekturbewegungen.</para>
        /// </summary>
        /// <param name="dtAltesBestDatum"> DateTime, Früheres Bestandsdatum </param>
        /// <param name="dtNeuesBestDatum"> DateTime, Neueres Bestandsdatum </param>
        /// <param name="iLfdNr"> LfdNr für den letzten Protokolleintrag </param>
        /// <param name="bDoEvents"> auf true setzen, wenn Application.DoEvents() benutzt werden soll. </param>
        /// <returns> int &lt; -1 -> Fehler beim Abgleich. </returns>
        protected int korrigiereUmBestKorr(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum,
            int iLfdNr, bool bDoEvents)
            {
            //Die nicht erfassten Bewegungen erfassen
            if (dtAltesBestDatum == dtNeuesBestDatum)
                return 0;
            // Replays stock corrections from BKORRPRT, walking its index per article and branch.
            // Each pair is entered by seeking IARTNR + FILIALE + the window start, and a row after
            // the window jumps to the same pair with a date 1000 years ahead. The result is -1
            // only when the file cannot be opened.
            if (null == m_BKORRPRT)
                m_BKORRPRT = new DBDatei("BKORRPRT");
            if (!m_BKORRPRT.isValid())
                return -1;
            m_BKORRPRT.select("BKORRPRT");
            DateTime dtMinimumDate; //der kleinere Wert des Datumspaares
            DateTime dtMaximumDate; //der größere Wert des Datumspaares
            if (dtAltesBestDatum < dtNeuesBestDatum)
                {
                dtMinimumDate = dtAltesBestDatum.AddDays(1);
                dtMaximumDate = dtNeuesBestDatum;
                }
            else
                {
                dtMinimumDate = dtNeuesBestDatum.AddDays(1);
                dtMaximumDate = dtAltesBestDatum;
                }
            string strDatum1 = string.Format("{0:D04}{1:D02}{2:D02}",
                dtMinimumDate.Year, dtMinimumDate.Month, dtMinimumDate.Day); //Ausgangspunkt des Zählens
            int iMaxKaliber = m_Einstellungen.getMaxGroesse();
            bool bAddieren = dtAltesBestDatum < dtNeuesBestDatum;
            m_BKORRPRT.HISTop();
            if (!m_BKORRPRT.eof())
                {
                string strIArtDummy = m_BKORRPRT.GetStr("IARTNR");
                string strFil = m_BKORRPRT.GetStr("FILIALE");
                m_BKORRPRT.HISSeek(strIArtDummy + strFil + strDatum1);
                while (!m_BKORRPRT.eof())
                    {
                    string strIArtNeu = m_BKORRPRT.GetStr("IARTNR");
                    string strFilNeu = m_BKORRPRT.GetStr("FILIALE");
                    // A change of article or branch re-seeks the new pair at the window start, so
                    // older corrections of each pair are not read.
                    if (strIArtNeu != strIArtDummy ||
                        strFil != strFilNeu)
                        {
                        if (bDoEvents)
                            Application.DoEvents();
                        strIArtDummy = m_BKORRPRT.GetStr("IARTNR");
                        strFil = m_BKORRPRT.GetStr("FILIALE");
                        m_BKORRPRT.HISSeek(strIArtDummy + strFil + strDatum1);
                        continue;
                        }
                    DateTime dt = m_BKORRPRT.GetDatum("DATUM");
                    if (dt > dtMaximumDate)
                        {
                        DateTime dtTmp = DateTime.Today.AddYears(1000);
                        string strDatumLimit = string.Format("{0:D04}{1:D02}{2:D02}",
                                        dtTmp.Year, dtTmp.Month, dtTmp.Day);
                        m_BKORRPRT.HISSeek(strIArtDummy + strFil + strDatumLimit);
                        continue;
                        }
                    // ART decides the booking. A Manuell1 row followed by a Manuell2 row of the
                    // same article and branch books Manuell2 minus Manuell1; 4 before and 6 after
                    // in a size books +2 forward. An Abgang row is booked against the window
                    // direction. Other kinds except MinusBest are negated and booked against the
                    // direction. Lone Manuell2 rows and MinusBest rows book nothing.
                    int iArt = m_BKORRPRT.GetInt("ART");
                    if (iArt == AI_Artikel.BKorrArtManuell1)
                        {
                        int[] iBestandBKorrM = new int[iMaxKaliber];
                        for (int i = 0; i < iBestandBKorrM.Length; i++)
                            iBestandBKorrM[i] = m_BKORRPRT.GetInt(string.Format("BEGR{0}", (i + 1)));
                        // The Manuell1 values are kept and the cursor moves on to look for the
                        // partner row. When the partner is found, the skip at the end of the loop
                        // passes over it.
                        m_BKORRPRT.HISSkip();
                        if (!m_BKORRPRT.eof() &&
                            strIArtDummy == m_BKORRPRT.GetStr("IARTNR") &&
                            strFil == m_BKORRPRT.GetStr("FILIALE") &&
                            m_BKORRPRT.GetInt("ART") == AI_Artikel.BKorrArtManuell2)
                            {
                            int[] iBestand = new int[iMaxKaliber];
                            for (int i = 0; i < iBestand.Length; i++)
                                iBestand[i] = m_BKORRPRT.GetInt(string.Format("BEGR{0}", (i + 1))) - iBestandBKorrM[i];
                            DateTime dtTmp = new DateTime(
                                dt.Year, dt.Month, dt.Day, 0, 0, 0);
                            // UHRZEIT is read as hh:mm:ss at offsets 0, 3 and 6, and a missing or
                            // unreadable part stays zero. Corrections carry an empty reference.
                            string strZeit = m_BKORRPRT.GetTrim("UHRZEIT");
                            if (strZeit.Length >= 2)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddHours(Convert.ToInt32(strZeit.Substring(0, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strZeit.Length >= 5)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddMinutes(Convert.ToInt32(strZeit.Substring(3, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strZeit.Length >= 7)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddSeconds(Convert.ToInt32(strZeit.Substring(6, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            korrigiereBestandSatz(bAddieren, strIArtDummy,
                                strFil, iBestand, iLfdNr, VorgangBestandkorr, dtTmp,
                                string.Empty);
                            }
                        }
                    else if (iArt != AI_Artikel.BKorrArtManuell2)
                        {
                        // Abgang quantities are booked unchanged against the window direction:
                        // going forward, an Abgang of 2 in a size takes 2 off.
                        if (iArt == AI_Artikel.BKorrArtAbgang)
                            {
                            int[] iBestandBKorrA = new int[iMaxKaliber];
                            for (int i = 0; i < iBestandBKorrA.Length; i++)
                                iBestandBKorrA[i] = m_BKORRPRT.GetInt(string.Format("BEGR{0}", (i + 1)));
                            DateTime dtTmp = new DateTime(
                                dt.Year, dt.Month, dt.Day, 0, 0, 0);
                            string strZeit = m_BKORRPRT.GetTrim("UHRZEIT");
                            if (strZeit.Length >= 2)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddHours(Convert.ToInt32(strZeit.Substring(0, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strZeit.Length >= 5)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddMinutes(Convert.ToInt32(strZeit.Substring(3, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strZeit.Length >= 7)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddSeconds(Convert.ToInt32(strZeit.Substring(6, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            korrigiereBestandSatz(!bAddieren, strIArtDummy,
                                strFil, iBestandBKorrA, iLfdNr, VorgangBestandkorr, dtTmp,
                                string.Empty);
                            }
                        else if (iArt != AI_Artikel.BKorrArtMinusBest)
                            {
                            // The values are negated and then booked against the direction. Going
                            // forward, an entry of 3 therefore adds 3; going back, it removes 3.
                            int[] iBestandBKorrMB = new int[iMaxKaliber];
                            for (int i = 0; i < iBestandBKorrMB.Length; i++)
                                iBestandBKorrMB[i] = m_BKORRPRT.GetInt(string.Format("BEGR{0}", (i + 1))) * -1;
                            DateTime dtTmp = new DateTime(
                                dt.Year, dt.Month, dt.Day, 0, 0, 0);
                            string strZeit = m_BKORRPRT.GetTrim("UHRZEIT");
                            if (strZeit.Length >= 2)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddHours(Convert.ToInt32(strZeit.Substring(0, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strZeit.Length >= 5)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddMinutes(Convert.ToInt32(strZeit.Substring(3, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            if (strZeit.Length >= 7)
                                {
                                try
                                    {
                                    dtTmp = dtTmp.AddSeconds(Convert.ToInt32(strZeit.Substring(6, 2)));
                                    }
                                catch (Exception)
                                    {
                                    }
                                }
                            korrigiereBestandSatz(!bAddieren,
                                strIArtDummy, strFil, iBestandBKorrMB,
                                iLfdNr, VorgangBestandkorr, dtTmp, string.Empty);
                            }
                        }
                    m_BKORRPRT.HISSkip();
                    }
                }
            return 0;
            }

        /// <summary>
        /// <para>Berücksichtigt die Soll/Ist-Abgleiche.</para>
        /// </summary>
        /// <param name="dtAltesBestDatum"> DateTime, Früheres Bestandsdatum </param>
        /// <param name="dtNeuesBestDatum"> DateTime, Neueres Bestandsdatum </param>
        /// <param name="iLfdNr"> LfdNr für den letzten Protokolleintrag </param>
        /// <param name="bDoEvents"> auf true setzen, wenn Application.DoEvents() benutzt werden soll. </param>
        /// <returns> int &lt; -1 -> Fehler beim Abgleich. </returns>
        protected int korrigiereSollIstAbgleich(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum,
            int iLfdNr, bool bDoEvents)
            {
            //Die nicht erfassten Bewegungen erfassen
            if (dtAltesBestDatum == dtNeuesBestDatum)
                return 0;
            // Replays target/actual reconciliations from WINVBUCH. Rows come in groups sharing
            // IARTNR, FILIALE and TIMESTAMP: SATZTYP 0 holds the difference, 1 the reconciliation,
            // and 2 a follow-up row with its own AZDAT. Groups whose date lies in the window are
            // booked with code INV and no reference.
            if (null == m_WINVBUCH)
                m_WINVBUCH = new DBDatei("WINVBUCH");
            if (!m_WINVBUCH.isValid())
                return -1;
            m_WINVBUCH.select("WINVBUCH");
            DateTime dtMinimumDate; //der kleinere Wert des Datumspaares
            DateTime dtMaximumDate; //der größere Wert des Datumspaares
            if (dtAltesBestDatum < dtNeuesBestDatum)
                {
                dtMinimumDate = dtAltesBestDatum.AddDays(1);
                dtMaximumDate = dtNeuesBestDatum;
                }
            else
                {
                dtMinimumDate = dtNeuesBestDatum.AddDays(1);
                dtMaximumDate = dtAltesBestDatum;
                }
            // Unlike the other passes, this key uses a two-digit year (yyMMdd) to match TIMESTAMP,
            // which is read back below with 2000 added to its first two digits.
            string strDatum1 = string.Format("{0:D02}{1:D02}{2:D02}",
                dtMinimumDate.Year % 100, dtMinimumDate.Month, dtMinimumDate.Day); //Ausgangspunkt des Zählens
            int iMaxKaliber = m_Einstellungen.getMaxGroesse();
            bool bAddieren = dtAltesBestDatum < dtNeuesBestDatum;
            m_WINVBUCH.HISTop();
            if (!m_WINVBUCH.eof())
                {
                string strIArtDummy = m_WINVBUCH.GetStr("IARTNR");
                string strFil = m_WINVBUCH.GetStr("FILIALE");
                m_WINVBUCH.HISSeek(strIArtDummy + strFil + strDatum1);
                while (!m_WINVBUCH.eof())
                    {
                    string strIArtNeu = m_WINVBUCH.GetStr("IARTNR");
                    string strFilNeu = m_WINVBUCH.GetStr("FILIALE");
                    if (strIArtNeu != strIArtDummy ||
                        strFil != strFilNeu)
                        {
                        if (bDoEvents)
                            Application.DoEvents();
                        strIArtDummy = m_WINVBUCH.GetStr("IARTNR");
                        strFil = m_WINVBUCH.GetStr("FILIALE");
                        m_WINVBUCH.HISSeek(strIArtDummy + strFil + strDatum1);
                        continue;
                        }
                    string strTimeStamp = m_WINVBUCH.GetStr("TIMESTAMP");
                    DateTime dt = new DateTime(
                        Convert.ToInt32(strTimeStamp.Substring(0, 2)) + 2000,
                        Convert.ToInt32(strTimeStamp.Substring(2, 2)),
                        Convert.ToInt32(strTimeStamp.Substring(4, 2)));
                    if (dt > dtMaximumDate)
                        {
                        // A row past the window jumps the article and branch to a date of all
                        // nines, beyond any six-digit timestamp, so the next pair is reached.
                        string strDatumLimit = new string('9', strDatum1.Length);
                        m_WINVBUCH.HISSeek(strIArtDummy + strFil + strDatumLimit);
                        continue;
                        }
                    // A row with another SATZTYP met on its own is passed over, so a group is
                    // entered only at its type-0 row.
                    if (m_WINVBUCH.GetInt("SATZTYP") != 0)
                        { // SATZTYP 0 -> 1. Satz (Ist-Bestand), 1 -> 2. Satz (Abgleich), 2 -> 3. Satz (Wareneingang)
                        m_WINVBUCH.HISSkip();
                        continue;
                        }
                    int[] iBestandDif = new int[iMaxKaliber];
                    for (int i = 0; i < iMaxKaliber; i++)
                        {
                        iBestandDif[i] =
                            m_WINVBUCH.GetInt(string.Format("BGR{0}", (i + 1)));
                        }
                    // The type-1 row must follow directly with the same article, branch and
                    // timestamp. If it does not, the loop continues on the row just reached,
                    // without another skip, so that row is examined in its own right.
                    if (m_WINVBUCH.HISSkip() != DBCode.__r4success ||
                       m_WINVBUCH.GetStr("IARTNR") != strIArtDummy ||
                       m_WINVBUCH.GetStr("FILIALE") != strFil ||
                       m_WINVBUCH.GetStr("TIMESTAMP") != strTimeStamp ||
                       m_WINVBUCH.GetInt("SATZTYP") != 1)
                        {
                        // 2. Datensatz
                        continue;
                        }
                    // For each size with a non-zero reconciliation value, that value is booked if
                    // difference plus reconciliation is not negative, or if
                    // AI_Einstellungen.MinusBestand allows negative stock. Otherwise the type-0
                    // difference is booked, and it counts only if positive. With difference 2,
                    // reconciliation -5 and MinusBestand off, the sum is -3, so 2 is booked.
                    bool bAbgleichNoetig = false;
                    int[] iBestandDifAbgl = new int[iMaxKaliber];
                    for (int i = 0; i < iMaxKaliber; i++)
                        {
                        iBestandDifAbgl[i] =
                            m_WINVBUCH.GetInt(string.Format("BGR{0}", (i + 1)));
                        if (iBestandDifAbgl[i] != 0)
                            {
                            if (iBestandDif[i] + iBestandDifAbgl[i] >= 0 ||
                                AI_Einstellungen.MinusBestand)
                                bAbgleichNoetig = true;
                            else
                                {
                                iBestandDifAbgl[i] = iBestandDif[i];
                                if (iBestandDifAbgl[i] > 0)
                                    bAbgleichNoetig = true;
                                }
                            }
                        }
                    // With nothing to book, the cursor moves past the type-1 row and the loop goes
                    // on.
                    if (!bAbgleichNoetig)
                        {
                        m_WINVBUCH.HISSkip();
                        continue;
                        }
                    // The row after the type-1 row is checked for a matching type-2 row; if its
                    // AZDAT, read as yyyyMMdd, lies after the window, the group is not booked. The
                    // cursor then stands after the type-1 row, and a type-2 row reached here is
                    // later passed over by the SATZTYP check.
                    if (m_WINVBUCH.HISSkip() == DBCode.__r4success &&
                       m_WINVBUCH.GetStr("IARTNR") == strIArtDummy &&
                       m_WINVBUCH.GetStr("FILIALE") == strFil &&
                       m_WINVBUCH.GetStr("TIMESTAMP") == strTimeStamp &&
                       m_WINVBUCH.GetInt("SATZTYP") == 2)
                        {
                        // gehört der 3. Satz auch schon dazu?
                        string strAzDat = m_WINVBUCH.GetStr("AZDAT");
                        DateTime dt3 = new DateTime(
                            Convert.ToInt32(strAzDat.Substring(0, 4)),
                            Convert.ToInt32(strAzDat.Substring(4, 2)),
                            Convert.ToInt32(strAzDat.Substring(6, 2)));
                        if (dt3 > dtMaximumDate)
                            bAbgleichNoetig = false;
                        }
                    if (!bAbgleichNoetig)
                        continue;
                    // jetzt den Korrektureinrag für Protokoll und Bestand schreiben
                    DateTime dtKorr = new DateTime(
                        dt.Year, dt.Month, dt.Day, 0, 0, 0);
                    // The booking is dated at midnight of the timestamp's day.
                    korrigiereBestandSatz(bAddieren, strIArtDummy,
                        strFil, iBestandDifAbgl, iLfdNr, VorgangInvBestAblgleich, dtKorr,
                        string.Empty);
                    }
                }
            return 0;
            }

        /// <summary>
        /// <para>Berücksichtigt die Warenverschiebungen.</para>
        /// </summary>
        /// <param name="dtAltesBestDatum"> DateTime, Früheres Bestandsdatum </param>
        /// <param name="dtNeuesBestDatum"> DateTime, Neueres Bestandsdatum </param>
        /// <param name="iLfdNr"> LfdNr für den letzten Protokolleintrag </param>
        /// <param name="bDoEvents"> auf true setzen, wenn Application.DoEvents() benutzt werden soll. </param>
        /// <returns> int &lt; -1 -> Fehler beim Abgleich. </returns>
        protected int korrigiereUmWV(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum,
            int iLfdNr, bool bDoEvents)
            {
            // Replays transfers between branches. With getWindowsUml the WV_POS and WV_KOPF pair
            // is read; otherwise UMLAGER is read, followed by UMBARLIS with UMBAR when getAnfBar
            // is set, or by UM_LIST. A source that cannot be opened is passed over, and this
            // method returns 0 in every case.
            if (dtAltesBestDatum == dtNeuesBestDatum)
                return 0;
            DateTime dtMinimumDate; //der kleinere Wert des Datumspaares
            DateTime dtMaximumDate; //der größere Wert des Datumspaares
            if (dtAltesBestDatum < dtNeuesBestDatum)
                {
                dtMinimumDate = dtAltesBestDatum.AddDays(1);
                dtMaximumDate = dtNeuesBestDatum;
                }
            else
                {
                dtMinimumDate = dtNeuesBestDatum.AddDays(1);
                dtMaximumDate = dtAltesBestDatum;
                }
            string strDatum1 = string.Format("{0:D04}{1:D02}{2:D02}",
                dtMinimumDate.Year, dtMinimumDate.Month, dtMinimumDate.Day); //Ausgangspunkt des Zählens
            int iMaxKaliber = m_Einstellungen.getMaxGroesse();
            // The receiving branch is booked with bAddieren and the sending branch with its
            // negation. A transfer of 3 pieces from branch X to Y, replayed forward, gives Y +3
            // and X -3, so the article's summary row nets to zero.
            bool bAddieren = dtAltesBestDatum < dtNeuesBestDatum;
            if (m_Einstellungen.getWindowsUml())
                {
                if (null == m_WV_KOPF)
                    m_WV_KOPF = new DBDatei("WV_KOPF");
                if (null == m_WV_POS)
                    m_WV_POS = new DBDatei("WV_POS");
                if (m_WV_KOPF.isValid() && m_WV_POS.isValid())
                    {
                    m_WV_KOPF.select("WV_KOPF");
                    // WV_POS is read through index WV_PDAT, keyed by IARTNR and the ERLEDIGT date,
                    // with the same per-article seek and 1000-years-ahead jump as the receipt
                    // pass.
                    m_WV_POS.select("WV_PDAT");
                    m_WV_POS.HISTop();
                    if (!m_WV_POS.eof())
                        {
                        string strIArtDummy = m_WV_POS.GetStr("IARTNR");
                        m_WV_POS.HISSeek(strIArtDummy + strDatum1);
                        while (!m_WV_POS.eof())
                            {
                            if (m_WV_POS.GetStr("IARTNR") != strIArtDummy)
                                {
                                if (bDoEvents)
                                    Application.DoEvents();
                                strIArtDummy = m_WV_POS.GetStr("IARTNR");
                                m_WV_POS.HISSeek(strIArtDummy + strDatum1);
                                continue;
                                }
                            DateTime dt = m_WV_POS.GetDatum("ERLEDIGT");
                            if (dt > dtMaximumDate)
                                {
                                DateTime dtTmp = DateTime.Today.AddYears(1000);
                                string strDatumLimit = string.Format("{0:D04}{1:D02}{2:D02}",
                                                dtTmp.Year, dtTmp.Month, dtTmp.Day);
                                m_WV_POS.HISSeek(strIArtDummy + strDatumLimit);
                                continue;
                                }
                            int iMenge = m_WV_POS.GetInt("MENGE_IST");
                            // A position is booked when MENGE_IST is non-zero, a head row is found
                            // under article plus VERSCHI_NR, and the head is not of kind
                            // AI_Umlager.ArtWarenein. The quantity goes into size GROESSE-1 and is
                            // booked to ANFIL and from VONFIL; the reference is article plus
                            // VERSCHI_NR.
                            if (iMenge != 0 && m_WV_KOPF.HISSeek(strIArtDummy +
                                m_WV_POS.GetStr("VERSCHI_NR")) == DBCode.__r4success &&
                                m_WV_KOPF.GetStr("ART") != AI_Umlager.ArtWarenein)
                                {
                                string strZuFil = m_WV_KOPF.GetStr("ANFIL");
                                string strVonFil = m_WV_KOPF.GetStr("VONFIL");
                                int[] iBestandUml = new int[iMaxKaliber];
                                iBestandUml[m_WV_POS.GetInt("GROESSE") - 1] += iMenge;
                                DateTime dtTmp = new DateTime(
                                    dt.Year, dt.Month, dt.Day, 0, 0, 0);
                                korrigiereBestandSatz(bAddieren, strIArtDummy,
                                    strZuFil, iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                    strIArtDummy + m_WV_POS.GetStr("VERSCHI_NR"));
                                korrigiereBestandSatz(!bAddieren, strIArtDummy,
                                    strVonFil, iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                    strIArtDummy + m_WV_POS.GetStr("VERSCHI_NR"));
                                }
                            m_WV_POS.HISSkip();
                            }
                        }
                    }
                }
            else
                {
                if (null == m_UMLAGER)
                    m_UMLAGER = new DBDatei("UMLAGER");
                if (m_UMLAGER.isValid())
                    {
                    m_UMLAGER.select("UMLAGER");
                    m_UMLAGER.HISTop();
                    // UMLAGER is scanned from top to bottom without a date key. DATUM is checked
                    // against the window per row, both ends inclusive, because the lower end is
                    // already one day past the earlier date.
                    while (!m_UMLAGER.eof())
                        {
                        if (bDoEvents)
                            Application.DoEvents();
                        // Only rows flagged EINGANG count. W_EINGANG 0 books the GR quantities to
                        // the receiving branch NACHFIL only; W_EINGANG 3 books them to NACHFIL and
                        // the reverse from VONFIL. Other values book nothing.
                        if (m_UMLAGER.GetBool("EINGANG"))
                            {
                            int iWerteingang = m_UMLAGER.GetInt("W_EINGANG");
                            if (iWerteingang == 0)
                                {
                                DateTime dt = m_UMLAGER.GetDatum("DATUM");
                                if (dt >= dtMinimumDate && dt <= dtMaximumDate)
                                    {
                                    int[] iBestandUml = new int[iMaxKaliber];
                                    for (int i = 0; i < iBestandUml.Length; i++)
                                        iBestandUml[i] = m_UMLAGER.GetInt(string.Format("GR{0}", (i + 1)));
                                    DateTime dtTmp = new DateTime(
                                        dt.Year, dt.Month, dt.Day, 0, 0, 0);
                                    korrigiereBestandSatz(bAddieren, m_UMLAGER.GetStr("IARTNR"),
                                        m_UMLAGER.GetStr("NACHFIL"), iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                        string.Empty);
                                    }
                                }
                            else if (iWerteingang == 3)
                                {
                                DateTime dt = m_UMLAGER.GetDatum("DATUM");
                                if (dt >= dtMinimumDate && dt <= dtMaximumDate)
                                    {
                                    int[] iBestandUml = new int[iMaxKaliber];
                                    for (int i = 0; i < iBestandUml.Length; i++)
                                        iBestandUml[i] = m_UMLAGER.GetInt(string.Format("GR{0}", (i + 1)));
                                    DateTime dtTmp = new DateTime(
                                        dt.Year, dt.Month, dt.Day, 0, 0, 0);
                                    korrigiereBestandSatz(bAddieren, m_UMLAGER.GetStr("IARTNR"),
                                        m_UMLAGER.GetStr("NACHFIL"), iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                        string.Empty);
                                    korrigiereBestandSatz(!bAddieren, m_UMLAGER.GetStr("IARTNR"),
                                        m_UMLAGER.GetStr("VONFIL"), iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                        string.Empty);
                                    }
                                }
                            }
                        m_UMLAGER.HISSkip();
                        }
                    }
                if (m_Einstellungen.getAnfBar())
                    {
                    if (null == m_UMBARLIS)
                        m_UMBARLIS = new DBDatei("UMBARLIS");
                    if (null == m_UMBAR)
                        m_UMBAR = new DBDatei("UMBAR");
                    if (m_UMBARLIS.isValid() && m_UMBAR.isValid())
                        {
                        m_UMBARLIS.select("UMBARIAB");
                        m_UMBAR.select("UMBARKNR");
                        m_UMBARLIS.HISTop();
                        while (!m_UMBARLIS.eof())
                            {
                            if (bDoEvents)
                                Application.DoEvents();
                            // A row counts when STATUS is 3 or more, VERSCHOBEN is set, GESTRICHEN
                            // is not, and BESTAETIGT falls in the window. Each such row moves one
                            // piece of size GROESSEIND from VONFIL to ANFIL, both read from the
                            // UMBAR header.
                            if (m_UMBARLIS.GetInt("STATUS") >= 3 &&
                                m_UMBARLIS.GetBool("VERSCHOBEN") &&
                                !m_UMBARLIS.GetBool("GESTRICHEN"))
                                {
                                DateTime dt = m_UMBARLIS.GetDatum("BESTAETIGT");
                                if (dt >= dtMinimumDate && dt <= dtMaximumDate)
                                    {
                                    // The control number is right-aligned in the width of
                                    // KONTROLLNR in UMBAR; with width 8, 123 becomes five spaces
                                    // plus "123", the form the hard seek needs. A row whose header
                                    // is not found books nothing.
                                    string strStrFrmt = string.Format("{{0,{0}}}",
                                        m_UMBAR.GetFeldLen("KONTROLLNR"));
                                    string strKontrollnr = string.Format(strStrFrmt,
                                        m_UMBARLIS.GetInt("KONTROLLNR"));
                                    if (m_UMBAR.HISHartSeek(strKontrollnr) == DBCode.__r4success)
                                        {
                                        string strIArtNr = m_UMBARLIS.GetStr("IARTNR");
                                        int[] iBestandUml = new int[iMaxKaliber];
                                        iBestandUml[m_UMBARLIS.GetInt("GROESSEIND") - 1] = 1;
                                        DateTime dtTmp = new DateTime(
                                            dt.Year, dt.Month, dt.Day, 0, 0, 0);
                                        korrigiereBestandSatz(bAddieren, strIArtNr,
                                            m_UMBAR.GetStr("ANFIL"), iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                            string.Empty);
                                        korrigiereBestandSatz(!bAddieren, strIArtNr,
                                            m_UMBAR.GetStr("VONFIL"), iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                            string.Empty);
                                        }
                                    }
                                }
                            m_UMBARLIS.HISSkip();
                            }
                        }
                    }
                else
                    {
                    if (null == m_UM_LIST)
                        m_UM_LIST = new DBDatei("UM_LIST");
                    if (m_UM_LIST.isValid())
                        {
                        m_UM_LIST.select("UM_LIST");
                        m_UM_LIST.HISTop();
                        while (!m_UM_LIST.eof())
                            {
                            // A row counts when ANZ_ZW is above 0, it is not GELOESCHT, it is
                            // BESTAETIGT, and DATUM lies in the window. ANZAHL pieces of size
                            // GROESSE then move from VONFIL to NACHFIL.
                            if (m_UM_LIST.GetInt("ANZ_ZW") > 0 &&
                                !m_UM_LIST.GetBool("GELOESCHT") &&
                                m_UM_LIST.GetBool("BESTAETIGT"))
                                {
                                DateTime dt = m_UM_LIST.GetDatum("DATUM");
                                if (dt >= dtMinimumDate && dt <= dtMaximumDate)
                                    {
                                    string strIArtNr = m_UM_LIST.GetStr("IARTNR");
                                    int[] iBestandUml = new int[iMaxKaliber];
                                    iBestandUml[m_UM_LIST.GetInt("GROESSE") - 1] =
                                        m_UM_LIST.GetInt("ANZAHL");
                                    DateTime dtTmp = new DateTime(
                                        dt.Year, dt.Month, dt.Day, 0, 0, 0);
                                    korrigiereBestandSatz(bAddieren, strIArtNr,
                                        m_UM_LIST.GetStr("NACHFIL"), iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                        string.Empty);
                                    korrigiereBestandSatz(!bAddieren, strIArtNr,
                                        m_UM_LIST.GetStr("VONFIL"), iBestandUml, iLfdNr, VorgangWarenverschiebung, dtTmp,
                                        string.Empty);
                                    }
                                }
                            m_UM_LIST.HISSkip();
                            if (bDoEvents)
                                Application.DoEvents();
                            }
                        }
                    }
                }
            return 0;
            }

        /// <summary>
        /// <para>Berücksichtigt die Reklamationen.</para>
        /// </summary>
        /// <param name="dtAltesBestDatum"> DateTime, Früheres Bestandsdatum </param>
        /// <param name="dtNeuesBestDatum"> DateTime, Neueres Bestandsdatum </param>
        /// <param name="bDoEvents"> auf true setzen, wenn Application.DoEvents() benutzt werden soll. </param>
        /// <returns> int &lt; -1 -> Fehler beim Abgleich. </returns>
        protected int korrigiereUmRekl(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum,
            bool bDoEvents)
            {
            return 0;
            }

        /// <summary>
        /// <para>Korrigiert einen Bestandssatz anhand der Parameter.</para>
        /// </summary>
        /// <param name="bAdd"> true, wenn addiert wird bzw. false, wenn subtrahiert wird. </param>
        /// <param name="strIArtNr"> Artikelnummer des zu korrigierenden Artikels. </param>
        /// <param name="strFil"> Filiale des Bestands. </param>
        /// <param name="vBest"> Mengen zur Korrektur des jeweiligen Bestands. </param>
        /// <param name="iLfdNrProt"> LfdNr für Protokolleintrag </param>
        /// <param name="strVorgang"> Protokoll-Eintrag: Vorgangstyp </param>
        /// <param name="dtDatumZeit"> Protokoll-Eintrag: Datum und Zeit wann die Korrektur erfasst wird. </param>
        /// <returns> int &lt; 0 -> Fehler in der Berechnung. </returns>
        protected int korrigiereBestandSatz(bool bAdd, string strIArtNr, string strFil,
            int[] vBest, int iLfdNrProt, string strVorgang, DateTime dtDatumZeit,
            string strReferenz)
            {
            // Applies one movement in three places: the WINVBEST row of article and branch, one
            // WINVBPRT protocol row, and the article's WINVBEST summary row under getSumZeiFIL.
            // m_WINVBEST must be open with its index selected, and m_WINVBPRT must be open when a
            // Vorgang is given. Returns 0 on success, -1 when a row cannot be appended or locked.
            string strFStr = string.Format("{{0:D0{0}}}", m_WINVBEST.GetFeldLen("ID"));
            string strID = string.Format(strFStr, getId());
            bool bNewEntry = false;
            // A missing row is appended with ID, article and branch; an existing row must be
            // locked before its values change.
            if (m_WINVBEST.HISSeek(strID + strIArtNr + strFil) != DBCode.__r4success)
                {
                if (m_WINVBEST.NeuAppend() != DBCode.__r4success)
                    return -1;
                bNewEntry = true;
                m_WINVBEST.Put("ID", strID);
                m_WINVBEST.Put("IARTNR", strIArtNr);
                m_WINVBEST.Put("FILIALE", strFil);
                }
            else
                {
                bNewEntry = false;
                if (!m_WINVBEST.HISLock())
                    return -1;
                }
            // An empty or null Vorgang, as passed by berechneReklamationen, updates the stock only
            // and writes no protocol row.
            bool bSchreibeProtokoll = strVorgang != null && strVorgang.Trim().Length > 0;
            bool bFirst = true;
            for (int i = 0; i < vBest.Length; i++)
                {
                if (vBest[i] != 0)
                    {
                    string strSize = string.Format("BGR{0}", (i + 1));
                    // A new row gets the signed quantity directly. In an existing row the quantity
                    // is added or taken away, and a result of exactly zero is stored as an empty
                    // field while negative results are kept. Stored 2 minus 3 writes -1; stored 3
                    // minus 3 leaves the field empty.
                    if (bNewEntry)
                        {
                        if (bAdd)
                            m_WINVBEST.Put(strSize, vBest[i]);
                        else
                            m_WINVBEST.Put(strSize, 0 - vBest[i]);
                        }
                    else
                        {
                        int iInt = 0;
                        if (bAdd)
                            iInt = m_WINVBEST.GetInt(strSize) + vBest[i];
                        else
                            iInt = m_WINVBEST.GetInt(strSize) - vBest[i];
                        if (iInt != 0)
                            m_WINVBEST.Put(strSize, iInt);
                        else
                            m_WINVBEST.Put(strSize, "");
                        }
                    // in Bestandsprotokoll einfuegen
                    if (bSchreibeProtokoll)
                        {
                        // At most one protocol row per call. It is appended at the first non-zero
                        // size and gets the key fields, the shared running number, the Vorgang
                        // code, and the date with its time as hhmmss; every non-zero size then
                        // gets its signed quantity. A null reference leaves REFERENZ empty.
                        if (bFirst)
                            {
                            if (m_WINVBPRT.NeuAppend() != DBCode.__r4success)
                                return -1;
                            m_WINVBPRT.Put("ID", strID);
                            m_WINVBPRT.Put("IARTNR", strIArtNr);
                            m_WINVBPRT.Put("FILIALE", strFil);
                            m_WINVBPRT.PutZero("LFDNR", iLfdNrProt);
                            m_WINVBPRT.Put("VORGANG", strVorgang);
                            m_WINVBPRT.PutDatum("DATUM", dtDatumZeit);
                            m_WINVBPRT.Put("ZEIT", string.Format("{0:D02}{1:D02}{2:D02}",
                                dtDatumZeit.Hour, dtDatumZeit.Minute, dtDatumZeit.Second));
                            if (strReferenz != null)
                                m_WINVBPRT.Put("REFERENZ", strReferenz);
                            bFirst = false;
                            }
                        if (bAdd)
                            m_WINVBPRT.Put(strSize, vBest[i]);
                        else
                            m_WINVBPRT.Put(strSize, 0 - vBest[i]);
                        }
                    }
                }
            // The branch row is finished before the summary row is looked up, because both use the
            // same m_WINVBEST cursor.
            m_WINVBEST.SchreibeAZ();
            m_WINVBEST.unlock();
            if (bSchreibeProtokoll && m_WINVBPRT.isValid())
                {
                m_WINVBPRT.SchreibeAZ();
                m_WINVBPRT.unlock();
                }
            bNewEntry = false;
            // The same delta goes to the article's summary row, keyed ID + IARTNR + getSumZeiFIL()
            // and created if missing. Unlike schreibeBestandSatz, negative summary values are kept
            // here and only zero is stored as empty.
            if (m_WINVBEST.HISSeek(strID + strIArtNr + m_Einstellungen.getSumZeiFIL()) != DBCode.__r4success)
                {
                if (m_WINVBEST.NeuAppend() != DBCode.__r4success)
                    return -1;
                bNewEntry = true;
                m_WINVBEST.Put("ID", strID);
                m_WINVBEST.Put("IARTNR", strIArtNr);
                m_WINVBEST.Put("FILIALE", m_Einstellungen.getSumZeiFIL());
                }
            else
                {
                bNewEntry = false;
                if (!m_WINVBEST.HISLock())
                    return -1;
                }
            for (int i = 0; i < vBest.Length; i++)
                {
                if (vBest[i] != 0)
                    {
                    string strSize = string.Format("BGR{0}", (i + 1));
                    if (bNewEntry)
                        {
                        if (bAdd)
                            m_WINVBEST.Put(strSize, vBest[i]);
                        else
                            m_WINVBEST.Put(strSize, 0 - vBest[i]);
                        }
                    else
                        {
                        int iInt = 0;
                        if (bAdd)
                            iInt = m_WINVBEST.GetInt(strSize) + vBest[i];
                        else
                            iInt = m_WINVBEST.GetInt(strSize) - vBest[i];
                        if (iInt != 0)
                            m_WINVBEST.Put(strSize, iInt);
                        else
                            m_WINVBEST.Put(strSize, "");
                        }
                    }
                }
            m_WINVBEST.SchreibeAZ();
            m_WINVBEST.unlock();
            m_WINVBEST.flush();
            return 0;
            }

        /// <summary>
        /// <para>Lässt die Reklamationsbestände in den Inventurbestand einfließen.</para>
        /// </summary>
        /// <returns> <0 -> Fehler beim Schreiben </returns>
        protected int berechneReklamationen(DateTime dtDatum)
            {
            // Adds the stock held by complaints. RV_REKLA is read through its date index on ERFDAT
            // from dtDatum minus AI_Einstellungen.ReklTage days through dtDatum; with ReklTage 30
            // that is the 30 days before dtDatum plus dtDatum itself. Only complaints flagged
            // BESTANDMIN with STATUS below 3 count.
            int iReturn = DBCode.__r4success;
            if (null == m_RV_REKLA)
                m_RV_REKLA = new DBDatei("RV_REKLA");
            if (null == m_RV_FIL)
                m_RV_FIL = new DBDatei("RV_FIL");
            if (!m_RV_REKLA.isValid() || !m_RV_FIL.isValid())
                return -1;
            m_RV_REKLA.select("RV_DATUM");
            m_RV_FIL.select("RV_FIL");
            int iMaxKaliber = m_Einstellungen.getMaxGroesse();
            DateTime dtMinimumDate = dtDatum.AddDays(AI_Einstellungen.ReklTage * -1); //der kleinere Wert des Suchdatums
            string strMinimumDate = string.Format("{0:D04}{1:D02}{2:D02}", dtMinimumDate.Year,
                dtMinimumDate.Month, dtMinimumDate.Day);
            m_RV_REKLA.HISSeek(strMinimumDate);
            while (!m_RV_REKLA.eof())
                {
                if (m_RV_REKLA.GetDatum("ERFDAT") > dtDatum)
                    break;
                if (m_RV_REKLA.GetBool("BESTANDMIN") && m_RV_REKLA.GetInt("STATUS") < 3)
                    {
                    string strIArtNr = m_RV_REKLA.GetStr("IARTNR");
                    string strUmlFil = m_RV_REKLA.GetTrim("UML_FIL");
                    string strRevoNr = m_RV_REKLA.GetStr("REKLAM_NR");
                    // For each complaint, all RV_FIL rows with the same REKLAM_NR are read. Each
                    // adds its GR quantities to UML_FIL when that is set, otherwise to the row's
                    // own FILIALE.
                    m_RV_FIL.HISSeek(strRevoNr);
                    while (!m_RV_FIL.eof())
                        {
                        if (strRevoNr != m_RV_FIL.GetStr("REKLAM_NR"))
                            break;
                        string strFil = strUmlFil == string.Empty ?
                            m_RV_FIL.GetStr("FILIALE") : strUmlFil;
                        int[] iBestand = new int[iMaxKaliber];
                        for (int i = 0; i < iBestand.Length; i++)
                            iBestand[i] = m_RV_FIL.GetInt(string.Format("GR{0}", (i + 1)));
                        // The booking is always an addition. The zero running number, empty
                        // Vorgang and default date matter only for a protocol row, which this call
                        // does not write.
                        korrigiereBestandSatz(true, strIArtNr, strFil,
                            iBestand, 0, string.Empty, default(DateTime), null);
                        m_RV_FIL.HISSkip();
                        }
                    }
                m_RV_REKLA.HISSkip();
                }
            // The result is success once both files are open.
            return iReturn;
            }

        #endregion intern methods
        }
    }
