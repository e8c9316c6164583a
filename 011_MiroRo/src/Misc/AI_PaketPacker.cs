using System;
using System.Collections.Generic;

namespace MiroRo.Misc
{
    /// <summary>
    /// Persistentenhalter Paket.
    /// Hält die Persistenz von Datensatz und Datei so lange in der Instanz fest 
    /// wie diese existiert. Sorgt auch für das rechtzeitige Schließen der
    /// Dateien.
    /// </summary>
    public class AI_PaketPacker : AI_Modell
    {
        /// <summary>
        /// ID
        /// </summary>
        protected int m_iId;

        /// <summary>
        /// ERFDAT ERFZEIT
        /// </summary>
        protected DateTime m_dtErfDatTime;

        protected string m_strTrackingcode;

        protected int m_iErfBenutz;

        protected string m_strVersender;

        protected string m_strFiliale;

        /// <summary>
        /// Kopfdatei "PKT_KOPF"
        /// </summary>
        protected TaldeVik.DBDatei m_PKT_KOPF;

        /// <summary>
        /// Datendatei "PKT_POS"
        /// </summary>
        protected TaldeVik.DBDatei m_PKT_POS;

        /// <summary>
        /// Konstruktor
        /// </summary>
        public AI_PaketPacker() :
            base()
        {
            reset();
        }

        /// <summary>
        /// Konstruktor
        /// ID eines persistenten Paket-Datensatzes
        /// </summary>
        /// <param name="iID">ID eines persistenten Paketdatensatzes</param>
        public AI_PaketPacker(int iID) :
            this()
        {
            if (load(iID))
            {
                m_bIstPersistent = true;
            }
        }

        /// <summary>
        /// Versuch, einen Paketdatensatz, der über seine ID identifiziert ist, zu 
        /// erlangen.
        /// </summary>
        /// <param name="iID">ID eines Paketdatensatzes</param>
        /// <returns>true = Erfolg; false = leider nicht geklappt</returns>
        public bool load(int iID)
        {

            // Any earlier state is cleared first, so fields from a previous parcel never survive a
            // failed lookup and the return value reflects only this load.
            if (istPersistent(false) || m_iId > 0)
            {
                reset();
            }
            m_iId = iID;
            // Forcing the seek makes sure the cursor is moved to this ID even when PKT_KOPF is
            // already open.
            if (seekIt(true) == TaldeVik.DBCode.__r4success)
            {
                m_bIstPersistent = true;
                m_iId = m_PKT_KOPF.GetInt("ID");
                m_strTrackingcode = m_PKT_KOPF.GetStr("TRACKING");
                m_strVersender = m_PKT_KOPF.GetStr("VERSENDER");
                m_strFiliale = m_PKT_KOPF.GetStr("FILIALE");
                m_dtErfDatTime = m_PKT_KOPF.GetDatum("ERFDAT");
                string strZeit = m_PKT_KOPF.GetTrim("ERFZEIT");
                // ERFZEIT is read as HHMMSS and added to the ERFDAT date, e.g. "143005" adds 14 h,
                // 30 min and 5 s. If the text is shorter or not numeric, the exception is
                // swallowed and any parts added before the failure remain, so the time can be
                // partial or just midnight.
                try
                {
                    m_dtErfDatTime = m_dtErfDatTime.AddHours((double)System.Convert.ToInt32(strZeit.Substring(0, 2)));
                    m_dtErfDatTime = m_dtErfDatTime.AddMinutes((double)System.Convert.ToInt32(strZeit.Substring(2, 2)));
                    m_dtErfDatTime = m_dtErfDatTime.AddSeconds((double)System.Convert.ToInt32(strZeit.Substring(4, 2)));
                }
                catch (System.Exception)
                {
                }
                m_iErfBenutz = m_PKT_KOPF.GetInt("ERFBENUTZ");

            }

            return m_bIstPersistent;
        }

        /// <summary>
        /// Versuch, einen Paketdatensatz, der über seinen Trackingcode identifiziert ist, zu 
        /// erlangen.
        /// </summary>
        /// <param name="strTrackingcode">Trackingcode eines Paketdatensatzes</param>
        /// <returns>true = Erfolg; false = leider nicht geklappt</returns>
        public bool load(string strTrackingcode)
        {

            // Same clearing as in load(int). m_iId is then left at 0, so the seek goes by tracking
            // code through the PKT_TRCK index.
            if (istPersistent(false) || m_iId > 0)
            {
                reset();
            }
            // The tracking code must not be the empty string, because seekIt treats an empty code
            // as a request to seek by ID.
            if (seekIt(true, strTrackingcode) == TaldeVik.DBCode.__r4success)
            {
                m_bIstPersistent = true;
                m_iId = m_PKT_KOPF.GetInt("ID");
                m_strTrackingcode = m_PKT_KOPF.GetStr("TRACKING");
                m_strVersender = m_PKT_KOPF.GetStr("VERSENDER");
                m_strFiliale = m_PKT_KOPF.GetStr("FILIALE");
                m_dtErfDatTime = m_PKT_KOPF.GetDatum("ERFDAT");
                string strZeit = m_PKT_KOPF.GetTrim("ERFZEIT");
                try
                {
                    m_dtErfDatTime = m_dtErfDatTime.AddHours((double)System.Convert.ToInt32(strZeit.Substring(0, 2)));
                    m_dtErfDatTime = m_dtErfDatTime.AddMinutes((double)System.Convert.ToInt32(strZeit.Substring(2, 2)));
                    m_dtErfDatTime = m_dtErfDatTime.AddSeconds((double)System.Convert.ToInt32(strZeit.Substring(4, 2)));
                }
                catch (System.Exception)
                {
                }
                m_iErfBenutz = m_PKT_KOPF.GetInt("ERFBENUTZ");

            }

            return m_bIstPersistent;
        }

        /// <summary>
        /// Zustand der Instanz zurücksetzen
        /// </summary>
        public void reset()
        {
            // The sentinels set here (0, null, DateTime.MaxValue, -1) are what the getters test to
            // decide whether a value is cached or must be read from the file.
            base.init();
            m_iId = 0;
            m_strTrackingcode = null;
            m_strVersender = null;
            m_strFiliale = null;
            m_dtErfDatTime = DateTime.MaxValue;
            m_iErfBenutz = -1;
            // The files are closed but not disposed, so the instance can reopen them on the next
            // seek.
            closeDateien();
        }

        /// <summary>
        /// Destruktor
        /// </summary>
        ~AI_PaketPacker()
        {
            // The finalizer passes false, so managed file objects are not touched on the
            // finalizer thread.
            Dispose(false);
        }

        /// <summary>
        /// Standard - Dispose - Methode
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    closeDateien();
                    if (m_PKT_KOPF != null) { m_PKT_KOPF.Dispose(); }
                    if (m_PKT_POS != null) { m_PKT_POS.Dispose(); }


                }// if ( disposing )
            }// if ( ! m_bDisposed )
            // Set outside the checks so that a second call does nothing.
            m_bDisposed = true;
        } // Dispose ( bool disposing )   

        /// <summary>
        /// Methodenhülle für seekIt.
        /// </summary>
        /// <param name="bRefresh">mit refresh</param>
        /// <returns>true, falls der Datensatz persistent ist</returns>
        public override bool istPersistent(bool bRefresh)
        {
            // With refresh, the whole record is read again from the file by ID, which also
            // replaces every cached field.
            if (bRefresh)
            {
                // Without a positive ID there is nothing to reload, so no file access happens.
                if (m_iId <= 0) { return false; }
                return load(m_iId);
            }

            return base.istGueltig();
        }
        /// <summary>
        /// Schließen aller bearbeiteten Dateien zusammen.
        /// </summary>
        public override void closeDateien()
        {
            if (m_PKT_KOPF != null)
                if (m_PKT_KOPF.isValid()) { m_PKT_KOPF.close(); }
            if (m_PKT_POS != null)
                if (m_PKT_POS.isValid()) { m_PKT_POS.close(); }

        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        public int getId()
        {
            return getId(false);
        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        /// <param name="bRefresh">mit refresh</param>
        public int getId(bool bRefresh)
        {
            if (!bRefresh)
            {
                // A cached positive ID is returned without touching the file.
                if (m_iId > 0) { return m_iId; }
            }

            // Ist die Instanz denn überhaupt persistent ???
            if (!Persistent)
            {
                return 0;
            }
            // Eigentlichen Datensatz finden
            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
            {
                return 0;
            }

            m_iId = m_PKT_KOPF.GetInt("ID");
            return m_iId;


        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        public string getTrackingcode()
        {
            return getTrackingcode(false);
        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        /// <param name="bRefresh">mit refresh</param>
        public string getTrackingcode(bool bRefresh)
        {
            if (!bRefresh)
            {
                // The cached value is handed out as a copy. A null cache means "not loaded" and
                // falls through to the file.
                if (m_strTrackingcode != null) { return string.Copy(m_strTrackingcode); }
            }

            // Ist die Instanz denn überhaupt persistent ???
            if (!Persistent)
            {
                // An empty string, not null, is returned when there is no record to read.
                return new string(' ', 0); ;
            }
            // Eigentlichen Datensatz finden
            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
            {
                return new string(' ', 0); ;
            }

            m_strTrackingcode = m_PKT_KOPF.GetStr("TRACKING");
            return string.Copy(m_strTrackingcode);

        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        public string getFiliale()
        {
            return getFiliale(false);
        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        /// <param name="bRefresh">mit refresh</param>
        public string getFiliale(bool bRefresh)
        {
            if (!bRefresh)
            {
                if (m_strFiliale != null) { return string.Copy(m_strFiliale); }
            }

            // Ist die Instanz denn überhaupt persistent ???
            if (!Persistent)
            {
                return new string(' ', 0); ;
            }
            // Eigentlichen Datensatz finden
            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
            {
                return new string(' ', 0); ;
            }

            m_strFiliale = m_PKT_KOPF.GetStr("FILIALE");
            return string.Copy(m_strFiliale);

        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        public DateTime getErfDatTime()
        {
            return getErfDatTime(false);
        }

        /// <summary>
        /// Standard Getter.
        /// </summary>
        /// <param name="bRefresh">mit refresh</param>
        public DateTime getErfDatTime(bool bRefresh)
        {
            if (!bRefresh)
            {
                // DateTime.MaxValue is the "not loaded" sentinel, and it is also what callers get
                // back when no record can be read.
                if (m_dtErfDatTime != DateTime.MaxValue) { return m_dtErfDatTime; }
            }

            // Ist die Instanz denn überhaupt persistent ???
            if (!Persistent)
            {
                return DateTime.MaxValue;
            }
            // Eigentlichen Datensatz finden
            if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
            {
                return DateTime.MaxValue;
            }

            m_dtErfDatTime = m_PKT_KOPF.GetDatum("ERFDAT");
            // Same HHMMSS parsing as in load; a malformed time leaves the date with whatever parts
            // were added before the failure.
            string strZeit = m_PKT_KOPF.GetTrim("ERFZEIT");
            try
            {
                m_dtErfDatTime = m_dtErfDatTime.AddHours((double)System.Convert.ToInt32(strZeit.Substring(0, 2)));
                m_dtErfDatTime = m_dtErfDatTime.AddMinutes((double)System.Convert.ToInt32(strZeit.Substring(2, 2)));
                m_dtErfDatTime = m_dtErfDatTime.AddSeconds((double)System.Convert.ToInt32(strZeit.Substring(4, 2)));
            }
            catch (System.Exception)
            {
            }
            return m_dtErfDatTime;
        }

        /// <summary>
        /// Standard Setter.
        /// Defaultmethode, die auf die Datei schreibt. Locken wird berücksichtigt.
        /// </summary>
        public bool setTrackingcode(string strTrackingcode)
        {
            return setTrackingcode(strTrackingcode, true);
        }
        /// <summary>
        /// Standard Setter.
        /// </summary>
        public bool setTrackingcode(string strTrackingcode, bool bWrite)
        {
            // m_bLocked ends up true only when the record was found but the lock was refused,
            // which lets callers tell a lock conflict from other failures.
            m_bLocked = false;
            bool bRet = true;

            // Will der Nutzer nur den Member beschreiben ?
            if (!bWrite)
            {
                // With bWrite false only the member changes; insert later writes it into a new
                // header. A null argument makes string.Copy throw.
                m_strTrackingcode = string.Copy(strTrackingcode);
                return bRet;
            }

            // Eigentlichen Datensatz finden
            if (seekIt(false) != TaldeVik.DBCode.__r4success)
            {
                bRet = false;
                return bRet;
            }

            // The field is written only while the record is locked, and the lock is released on
            // both the success and the failure path of Put.
            if (!m_PKT_KOPF.HISLock())
            {
                m_bLocked = true;
                bRet = false;
                return bRet;
            }

            if (m_PKT_KOPF.Put("TRACKING", strTrackingcode) == TaldeVik.DBCode.__r4success)
            {
                // The cache is updated only after a successful Put, so it never shows a value the
                // file did not accept.
                m_strTrackingcode = string.Copy(strTrackingcode);
            }
            else { bRet = false; }

            m_PKT_KOPF.unlock();

            return bRet;

        }
        /// <summary>
        /// Standard Setter.
        /// Defaultmethode, die auf die Datei schreibt. Locken wird berücksichtigt.
        /// </summary>
        public bool setFiliale(string strFiliale)
        {
            return setFiliale(strFiliale, true);
        }
        /// <summary>
        /// Standard Setter.
        /// </summary>
        public bool setFiliale(string strFiliale, bool bWrite)
        {
            m_bLocked = false;
            bool bRet = true;

            // Will der Nutzer nur den Member beschreiben ?
            if (!bWrite)
            {
                m_strFiliale = string.Copy(strFiliale);
                return bRet;
            }

            // Eigentlichen Datensatz finden
            if (seekIt(false) != TaldeVik.DBCode.__r4success)
            {
                bRet = false;
                return bRet;
            }

            // Same lock, write and unlock order as setTrackingcode.
            if (!m_PKT_KOPF.HISLock())
            {
                m_bLocked = true;
                bRet = false;
                return bRet;
            }

            if (m_PKT_KOPF.Put("FILIALE", strFiliale) == TaldeVik.DBCode.__r4success)
            {
                m_strFiliale = string.Copy(strFiliale);
            }
            else { bRet = false; }

            m_PKT_KOPF.unlock();

            return bRet;

        }

        public int insert( List<Artikel> listArtikel)
        {

            // Both files are opened on demand; -1 signals that either one could not be opened.
            if (m_PKT_KOPF == null) { m_PKT_KOPF = new TaldeVik.DBDatei("PKT_KOPF"); }
            if (!m_PKT_KOPF.isValid()) { m_PKT_KOPF.OpenDatei("PKT_KOPF"); }
            if (m_PKT_POS == null) { m_PKT_POS = new TaldeVik.DBDatei("PKT_POS"); }
            if (!m_PKT_POS.isValid()) { m_PKT_POS.OpenDatei("PKT_POS"); }
            if (!m_PKT_KOPF.isValid() || !m_PKT_POS.isValid()) { return -1; }
            // Automatic AZ writing is switched off during the insert, and the previous settings
            // are restored in finally even when an exception occurs.
            bool bAZK = m_PKT_KOPF.SetAutoAZ(false);
            bool bAZP = m_PKT_POS.SetAutoAZ(false);
            m_PKT_KOPF.select("PKT_KOPF");
            m_PKT_POS.select("PKT_POS");
            try
            {
                // The PKT_KOPF counter is held while the next ID is chosen and the header is
                // appended, so two writers cannot pick the same ID. It is released before the item
                // lines are written.
                using (MiroRo.Misc.AI_Zaehler azKunde = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.PKT_KOPF, true))
                {
                    if (!azKunde.istGueltig()) { return -1; }

                    // Freie ID besorgen
                    this.m_iId = getNextID();
                    if (this.m_iId > 0)
                    {
                        if (m_PKT_KOPF.NeuAppend() != TaldeVik.DBCode.__r4success)
                            this.m_iId = 0;
                        else
                        {
                            // The ID is zero-padded to the field length, e.g. length 6 and ID 42
                            // give "{0:D06}" and "000042", which is the key form seekIt searches
                            // for.
                            string format = "{0:D0" + m_PKT_KOPF.GetFeldLen("ID") + "}";
                            m_PKT_KOPF.Put("ID", string.Format(format, this.m_iId));
                            // The ID is flushed before the other fields are put, and only the
                            // members that were set beforehand (non-null) are written.
                            m_PKT_KOPF.flush();
                            m_bIstPersistent = true;
                            if (m_strTrackingcode != null) { m_PKT_KOPF.Put("TRACKING", m_strTrackingcode); }
                            if (m_strVersender != null) { m_PKT_KOPF.Put("VERSENDER", m_strVersender); }
                            if (m_strFiliale != null) { m_PKT_KOPF.Put("FILIALE", m_strFiliale); }
                            // The capture stamp that load reads back: date, time as HHMMSS and user.
                            DateTime jetzt = DateTime.Now;
                            m_PKT_KOPF.PutDatum("ERFDAT", jetzt);
                            m_PKT_KOPF.Put("ERFZEIT", jetzt.ToString("HHmmss"));
                            m_PKT_KOPF.Put("ERFBENUTZ", ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId());
                            m_PKT_KOPF.SchreibeAZ();
                            m_PKT_KOPF.unlock();
                            m_PKT_KOPF.flush();
                        }
                    }
                    azKunde.UnLockZaehler();
                    if (this.m_iId <= 0) { return this.m_iId; }

                    // Item lines are numbered from 1 in list order and carry the header ID as
                    // their key prefix.
                    int i = 0;
                    foreach (AI_PaketPacker.Artikel artikel in listArtikel)
                    {
                        if (m_PKT_POS.NeuAppend() == TaldeVik.DBDatei.SUCCESS)
                        {
                            m_PKT_POS.PutZero("ID", this.m_iId);
                            m_PKT_POS.PutZero("POS", ++i);
                            m_PKT_POS.Put("IARTNR", artikel.m_strIArtNr);
                            m_PKT_POS.PutZero("GRIDX", artikel.m_iGrPos);
                            m_PKT_POS.Put("ARTIKEL_NR", artikel.m_strArtikel_Nr);
                            m_PKT_POS.Put("GROESSE", artikel.m_strGroesse);

                            // Datensatz freigeben
                            m_PKT_POS.SchreibeAZ();
                            m_PKT_POS.unlock();
                        }
                    }
                }
            }
            finally
            {

                // Ausführung von BackUp rückgängig machen
                m_PKT_KOPF.SetAutoAZ(bAZK);
                m_PKT_POS.SetAutoAZ(bAZP);

            }// try...finally

            // Returns the new ID, 0 when no ID could be obtained or appended, and -1 when a file
            // or the counter is unusable.
            return this.m_iId;
        }
        /// <summary>
        /// Das Löschen eines Datensatzes braucht mehrere Datensätze,
        /// aus diesem Grund wird diese Methode hier überschrieben,
        /// </summary>
        /// <returns>Erfolg</returns>
        public bool loesche()
        {
            // Keine ID ?
            if (getId(true) <= 0) { return false; }

            // Kopfdatensatz finden


            if (this.seekIt(true) != TaldeVik.DBCode.__r4success) { return true; }

            // Kopfdatensatz sperren
            if (!m_PKT_KOPF.HISLock()) { return false; }

            // Lösch-Flag in den Positionssätzen setzen
            bool bWeitermachen = true;
            // The loop ends only when seekPos finds no more lines for this ID, so each pass relies
            // on LoeschSatz removing the line from what seekPos finds.
            while (this.seekPos() == TaldeVik.DBCode.__r4success)
            {
                // Positionssatz sperren
                if (!m_PKT_POS.HISLock())
                {
                    // A line that cannot be locked stops the delete; the header is then kept,
                    // while lines already deleted stay deleted.
                    bWeitermachen = false;
                    break;
                }
                m_PKT_POS.LoeschSatz();
                m_PKT_POS.unlock();
            }
            if (bWeitermachen)
            {
                // The header is deleted only after all its lines, so no line is left without its
                // header.
                m_PKT_KOPF.LoeschSatz();
                m_PKT_KOPF.unlock();
            }
            else
            {
                bWeitermachen = false;
                m_PKT_KOPF.unlock();
            }

            // Instanz zurücksetzen
            if (bWeitermachen)
                reset();

            return bWeitermachen;

        }// loesche

        #region Hilfsmethoden

        /// <summary>
        /// Versucht den dem m_iId zugeordneten Datensatz zu finden. Wenn die
        /// Datei noch nicht geöffnet ist, wird sie geöffnet. Auf den Kopfdatei-
        /// datensatz, der gerade bearbeitetet wird, wird nichts geschrieben.
        /// </summary>
        /// <param name="bForceIt">mit Force</param>
        /// <returns>Erfolg auf dem lokalen Dateisystem</returns>
        protected int seekIt(bool bForceIt)
        {
            return seekIt(bForceIt, string.Empty);
        }// seekIt


        /// <summary>
        /// Versucht den dem m_iId bzw. dem Trackingcode zugeordneten Datensatz zu finden. Wenn die
        /// Datei noch nicht geöffnet ist, wird sie geöffnet. Auf den Kopfdatei-
        /// datensatz, der gerade bearbeitetet wird, wird nichts geschrieben.
        /// </summary>
        /// <param name="bForceIt">mit Force</param>
        /// <param name="strCode">Trackingcode</param>
        /// <returns>Erfolg auf dem lokalen Dateisystem</returns>
        protected int seekIt(bool bForceIt, string strCode)
        {
            bool bOK = false;
            int e = TaldeVik.DBCode.__r4success;

            // A call with no code and no positive ID returns -1 before any file is opened.
            if (strCode == string.Empty && m_iId <= 0) { return -1; }

            // Kopfdatei sicherstellen
            if (m_PKT_KOPF == null) m_PKT_KOPF = new TaldeVik.DBDatei();
            if (!m_PKT_KOPF.isValid())
            {
                // Opening the file sets bOK, so a freshly opened file is always positioned. If the
                // file was already open and bForceIt is false, success is returned without seeking
                // and the current record is assumed to be the right one.
                e = m_PKT_KOPF.OpenDatei("PKT_KOPF");
                if (e == TaldeVik.DBCode.__r4success)
                {
                    bOK = true;

                }
                else
                {
                    return e;
                }
            }
            if (!m_PKT_KOPF.isValid()) { return -1; }
            if (bOK || bForceIt)
            {
                // passenden Datensatz suchen
                if (strCode == string.Empty)
                {
                    e = m_PKT_KOPF.select("PKT_KOPF");
                }
                else
                {
                    // PKT_TRCK is the tracking-code index; PKT_KOPF is the ID index.
                    e = m_PKT_KOPF.select("PKT_TRCK");
                }

                if (e != TaldeVik.DBCode.__r4success)
                {
                    return e;

                }

                if (strCode == string.Empty)
                {
                    // The key is padded the same way as in insert, e.g. length 6 and ID 42 give
                    // "000042".
                    string format = "{0:D0" + m_PKT_KOPF.GetFeldLen("ID") + "}";
                    e = m_PKT_KOPF.HISHartSeek(string.Format(format, m_iId));
                }
                else
                {
                    e = m_PKT_KOPF.HISHartSeek(strCode);
                }

            }// if ( bOK || bForceIt )

            return e;

        } // seekIt


        /// <summary>
        /// Versucht den zur ID gehörigen Positionsdatensatz zu finden.
        /// </summary>
        /// <returns>Erfolg auf dem lokalen Dateisystem</returns>
        protected int seekPos()
        {
            return seekPos(string.Empty);
        }

        protected int seekPos(string strPos)
        {
            // With no ID, line lookups return -1.
            if (m_iId <= 0) { return -1; }

            int e = TaldeVik.DBCode.__r4success;
            if (m_PKT_POS == null) { m_PKT_POS = new TaldeVik.DBDatei(); }
            if (!m_PKT_POS.isValid()) { e = m_PKT_POS.OpenDatei("PKT_POS"); }
            if (e == TaldeVik.DBCode.__r4success)
            {
                m_PKT_POS.select("PKT_POS");
                string format = "{0:D0" + m_PKT_POS.GetFeldLen("ID") + "}";
                // A prefix seek: the padded ID alone finds the first line of the parcel, and the
                // ID followed by strPos narrows it to one line.
                e = m_PKT_POS.HISSeek(string.Format(format, m_iId) + strPos);
            }
            return e;
        }

        /// <summary>
        /// Die erste offene ID wird besorgt.
        /// </summary>
        /// <returns>gewünschte ID</returns>
        protected int getNextID()
        {
            // This uses a separate handle, so the cursor of m_PKT_KOPF is not moved.
            int iRet = 0;
            TaldeVik.DBDatei m_VUDF = new TaldeVik.DBDatei("PKT_KOPF");
            if (!m_VUDF.isValid()) { return 0; }
            m_VUDF.select("PKT_KOPF");

            // An empty file, or a deleted last record without an ID, starts numbering at 1.
            if ((m_VUDF.bottom() != TaldeVik.DBCode.__r4success) || (m_VUDF.deleted() && m_VUDF.GetStr("ID").Trim() == string.Empty))
            {
                // leere Datei
                iRet = 1;
                m_VUDF.close();
                m_VUDF.Dispose();
                return iRet;
            }
            string strID = m_VUDF.GetStr("ID");
            if (strID.Trim() != string.Empty)
            {
                // The largest ID that fits the field, e.g. length 6 gives 999999. Only when last+1
                // would exceed this are gaps searched for.
                int iMaxVal = System.Convert.ToInt32(System.Math.Pow(10.0, m_VUDF.GetFeldLen("ID")) - 1.0);
                iRet = System.Convert.ToInt32(strID) + 1;
                if (iRet > iMaxVal)
                {
                    // Folge der vergebenen ID um Lücken erkennen
                    m_VUDF.HISTop();
                    // Walks the IDs in index order and takes the first gap, e.g. 1, 2, 5 yields 3.
                    // The check starts from 0, so a missing 1 is found as well.
                    if (!m_VUDF.eof())
                    {
                        int iAktVal = 0;
                        int iVorVal = 0;
                        // Da ID nicht vorkommen muß, wird hier explizit das Intervall angegeben
                        do
                        {
                            iAktVal = System.Convert.ToInt32(m_VUDF.GetStr("ID"));
                            if (iAktVal > iVorVal + 1)
                            {
                                iRet = iVorVal + 1;
                                break;
                            }
                            iVorVal = iAktVal;
                            m_VUDF.HISSkip();
                        } while (!m_VUDF.eof());
                    }

                }// if ( iRet > iMaxVal )	

            }// if ( strID.Trim() != string.Empty )

            m_VUDF.close();
            m_VUDF.Dispose();

            return iRet;
        } // getNextID

        /// <summary>
        /// One item line passed to insert. m_strPos is not written; positions are numbered by
        /// insert instead.
        /// </summary>
        public class Artikel
        {
            public string m_strPos;
            public string m_strIArtNr;
            public int m_iGrPos;
            public string m_strArtikel_Nr;
            public string m_strGroesse;

            public Artikel()
            {
                m_strPos = string.Empty;
                m_strIArtNr = string.Empty;
                m_iGrPos = 0;
                m_strArtikel_Nr = string.Empty;
                m_strGroesse = string.Empty;
            }
        }

        #endregion Hilfethoden


        #region DRUCKEN
        /// <summary>
        /// Drucken eines Paketzettels
        /// </summary>
        /// <param name="bVorschau">mit Vorschau</param>
        /// <param name="iAnzDruck">Anzahl der Ausdrucke</param>
        public bool drucke(bool bVorschau, int iAnzDruck = 1)
        {
            // The slip is printed only when the parcel is persistent and both the layout and the
            // printer are configured. Note that the printer is read from the "Umlagern" section.
            bool bOK = false;
            if (!istPersistent()) { return bOK; }
            string strLayout = MiroRo.MiroRoNET.GetIniApp("Paket", "Layout", "").Trim();
            if (strLayout.Length == 0) { return bOK; }

            string strDrucker = MiroRo.MiroRoNET.GetIniArbApp("Umlagern", "Drucker", "").Trim();
            if (strDrucker.Length == 0) { return bOK; }


            string strTmpPath = MiroRo.Drucken.AI_DruckBasis.getTmpDir(true);


            string strFILE = "AUSW201.DBF";
            TaldeVik.DBDatei m_AUSW = null;
            try
            {
                m_AUSW = new TaldeVik.DBDatei();
                // The header record is copied into a temporary AUSW201.DBF with the PKT_KOPF
                // structure, which the print layout reads from strTmpPath.
                if (m_AUSW.HISCreate(strTmpPath + strFILE, TaldeVik.DBCode.GetDBF() + "PKT_KOPF", false) == TaldeVik.DBDatei.SUCCESS)
                {
                    m_AUSW.InitFelder();
                    m_AUSW.SetAutoAZ(false);
                    if (seekIt(true) == TaldeVik.DBDatei.SUCCESS)
                    {
                        m_AUSW.copyRecord(m_PKT_KOPF);
                        bOK = true;
                    }

                }
            }
            catch (System.Exception)
            {
                bOK = false;
            }
            finally
            {
                // The temporary file is closed and disposed even after an exception, so it is
                // released before printing.
                if (m_AUSW != null)
                {
                    if (m_AUSW.isValid()) { m_AUSW.close(); };
                    m_AUSW.Dispose();
                }
            }


            if (bOK)
            {
                // A preview always shows a single copy, and a count of zero or less is treated as
                // 1.
                if (bVorschau == true || iAnzDruck <= 0) { iAnzDruck = 1; }

                // Printing stops at the first failed copy, and that failure is the return value.
                while (bOK && iAnzDruck-- > 0)
                {
                    bOK = MiroRo.Drucken.AI_DruckBasis.druckeListe("Paketzettel", strLayout, strDrucker, "H", strTmpPath, bVorschau);
                }

            }

            return bOK;
        }
        #endregion DRUCKEN
    }
}
