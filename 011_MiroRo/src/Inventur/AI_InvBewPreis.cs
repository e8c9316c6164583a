/*
 * Keeps one WINVPLST row in memory (ID, name, text, price date, cut-off date, last user) and
 * copies article prices into WINVPREI rows tagged with that ID. Getters serve cached fields and
 * otherwise read from m_WINVPLST after seekIt has positioned it, while setters either change only
 * the cache or lock, write and unlock that row. insert draws a new ID from getNextID under a
 * counter lock, and sicherePreise clears old WINVPREI rows through loeschePreise before calling
 * schreibePreise for every live ARTIKEL row, removing partial results again on failure. A second,
 * process-wide lock is a file named after the ID that holds the locking user's ID: sperre creates
 * it, entsperre deletes it and werSperrt reports its holder. DateTime.MaxValue marks an unset
 * date, and a MinValue read from the file is mapped to it.
 */
using System;
using System.Collections;

using TaldeVik;
using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Misc;

namespace MiroRo.Inventur
{
	public class AI_InvBewPreis : AI_Modell
	{
		#region VARIABLEN

		/// <summary>
		/// Static, so the lock file handle is shared by every instance in the process: while any
		/// instance holds it, sperre on another instance returns true without opening a second
		/// file.
		/// </summary>
		private static System.IO.FileStream    s_fs;
		private static System.IO.BinaryWriter  s_writer;
		/// <summary>
		/// Instance that opened the lock file; reset releases the static handles only when called
		/// on this instance.
		/// </summary>
		private static AI_InvBewPreis          s_owner;
		
		/// <summary>
		/// 0 means no row; loaded and inserted IDs are positive, and getId and seekIt treat any
		/// value &lt;= 0 as unset.
		/// </summary>
		protected int        m_iId;
		protected string     m_strName;
		protected string     m_strText;
		/// <summary>
		/// Both dates use DateTime.MaxValue as not set; insert skips writing a date while it holds
		/// that value.
		/// </summary>
		protected DateTime   m_dtPreisDatum;
		protected DateTime   m_dtStichtag;
		/// <summary>
		/// -1 means unset; setLastUser rejects negative values, so a real user ID never collides
		/// with it.
		/// </summary>
		protected int        m_iLastUser;	
		
		// Datenbankobjekte
		protected DBDatei	m_WINVPLST;
		/// <summary>
		/// m_WINVPLST is positioned by seekIt and read by the getters; the remaining handles are
		/// only used by sicherePreise, schreibePreise and loeschePreise, and each is created on
		/// first use.
		/// </summary>
		protected DBDatei m_WINVPREI;
		protected DBDatei m_ARTIKEL;
		protected DBDatei m_ARTDAT;
		protected DBDatei m_FIL_PREI;
		protected DBDatei m_MANPRGR;
		protected DBDatei m_PREISGRP;

		#endregion VARIABLEN
		

		#region KONSTRUKTOREN

		/// <summary>
		/// Konstruktor. Erzeugt ein leeres Objekt.
		/// </summary>
		public AI_InvBewPreis() 
            : base()
		{

			// Brings all fields to their unset values (0, null, MaxValue, -1) before any loading.
			this.reset();

		}	// Konstruktor		


		/// <summary>
		/// Diese Methode erzeugt ein Objekt über den Primärschlüssel
		/// </summary>
		/// <param name="iID">der Primärschlüssel</param>
		public AI_InvBewPreis(int iID)
            : this()
		{

			// load already sets m_bIstPersistent on success; after a failed load m_iId still holds
			// the requested value while the other fields keep their reset values.
			if(load(iID)) 
			{				
				m_bIstPersistent = true;				
			}


		}	// Konstruktor


		/// <summary>
		/// Diese Methode erzeugt ein Objekt anhand der aktuellen Position der
		/// angegebeben Datei. Es wird am Primärschlüssel keine Suche durchgeführt.
		/// </summary>
		/// <param name="WINVPLST">die Datenbankdatei</param>
		protected AI_InvBewPreis(TaldeVik.DBDatei WINVPLST) : this()
		{

			// No seek happens here: the values come from whatever row WINVPLST currently points
			// at, which getInvBewPreisListe advances row by row.
			m_bIstPersistent = true;
			m_iId = WINVPLST.GetInt("ID");
			m_strName = WINVPLST.GetStr("NAME");
			m_strText = WINVPLST.GetStr("TEXT");
			m_dtPreisDatum = WINVPLST.GetDatum("PREISDATUM");
			if (m_dtPreisDatum == DateTime.MinValue)
			{
				m_dtPreisDatum = DateTime.MaxValue;
			}
			m_dtStichtag = WINVPLST.GetDatum("STICHTAG");
			if (m_dtStichtag == DateTime.MinValue)
			{
				m_dtStichtag = DateTime.MaxValue;
			}
			m_iLastUser = WINVPLST.GetInt("LASTUSER");

		}	// Konstruktor

		#endregion KONSTRUKTOREN


		#region METHODEN

		/// <summary>
		/// An object that already holds data is reset first, and reset also releases the static
		/// lock handles if this object owns them, so load (and istPersistent(true), which calls it)
		/// on the lock holder closes its lock stream without deleting the lock file.
		/// </summary>
		public bool load(int iID)
		{
			// Wurde vorher ein anderes Artikel geladen, dann
			// diese Attribute initialisieren

			if (istPersistent(false) || m_iId > 0)
			{
				reset();
			}

			// Jetzt neues Objekt laden
			m_iId = iID;

			// seekIt(true) forces a fresh keyed seek even when the file is already open.
			if (seekIt(true) == TaldeVik.DBCode.__r4success)
			{
				m_bIstPersistent = true;
				m_iId = m_WINVPLST.GetInt("ID");
				m_strName = m_WINVPLST.GetStr("NAME");
				m_strText = m_WINVPLST.GetStr("TEXT");
				m_dtPreisDatum = m_WINVPLST.GetDatum("PREISDATUM");
				if (m_dtPreisDatum == DateTime.MinValue)
				{
					m_dtPreisDatum = DateTime.MaxValue;
				}
				m_dtStichtag = m_WINVPLST.GetDatum("STICHTAG");
				if (m_dtStichtag == DateTime.MinValue)
				{
					m_dtStichtag = DateTime.MaxValue;
				}
				m_iLastUser = m_WINVPLST.GetInt("LASTUSER");

			}

			return m_bIstPersistent;

		}	// load


		/// <summary>
		/// The lock file itself is only closed here, not deleted; entsperre is what removes it.
		/// </summary>
		public void reset()
		{

			// Die Attribute initialisieren

			this.init();			// Basisklasse initialisieren
			
			m_iId = 0;
			m_strName = null;
			m_strText = null;
			m_dtPreisDatum = DateTime.MaxValue;
			m_dtStichtag = DateTime.MaxValue;
			m_iLastUser = -1;

			// The static lock handles are released here too, but only by the object that took
			// the lock.
			if (s_owner == this && s_writer != null)
			{
				s_writer.Close();
				s_writer = null;
			}
			if (s_owner == this && s_fs != null)
			{
				s_fs.Close();
				s_fs = null;
				s_owner = null;
			}

			// Handles are closed but kept assigned, so later calls can reopen them.
			this.closeDateien();

		}	// reset


		/// <summary>
		/// The finalizer passes false, so managed objects are left to their own finalizers.
		/// </summary>
		~AI_InvBewPreis()
		{
			Dispose(false);
		}


		/// <summary>
		/// Only an explicit Dispose releases the database handles; a run from the finalizer merely
		/// marks the object as disposed.
		/// </summary>
		protected override void Dispose(bool disposing) 
		{
			
			if (!m_bDisposed)
			{
				if (disposing)
				{
                    real_destructor();
				}

				m_bDisposed = true;
			}

		}	// Dispose

	    
        /// <summary>
        /// Closes every open handle first, then disposes each non-null one.
        /// </summary>
        private void real_destructor()
        {
            this.closeDateien();

            if (m_WINVPLST != null) m_WINVPLST.Dispose();
            if (m_WINVPREI != null) m_WINVPREI.Dispose();
            if (m_ARTIKEL != null) m_ARTIKEL.Dispose();
            if (m_ARTDAT != null) m_ARTDAT.Dispose();
            if (m_FIL_PREI != null) m_FIL_PREI.Dispose();
            if (m_PREISGRP != null) m_PREISGRP.Dispose();
            if (m_MANPRGR != null) m_MANPRGR.Dispose();
        }

	    
		/// <summary>
		/// With bRefresh the row is re-read through load, which resets cached fields and possibly
		/// the lock handles; without it only the base class's istGueltig decides.
		/// </summary>
		public override bool istPersistent(bool bRefresh)
		{
			
			if (bRefresh)
			{
				
				if (m_iId <= 0)
				{
					return false;
				}
				
				return this.load(m_iId);
			
			}	// if

			return istGueltig();

		}	// istPersistent



		/// <summary>
		/// Closes only handles that exist and report valid; the objects stay assigned so they can
		/// be reopened.
		/// </summary>
		public override void closeDateien()
		{

			if (m_WINVPLST != null && m_WINVPLST.isValid()) m_WINVPLST.close();
			if (m_WINVPREI != null && m_WINVPREI.isValid()) m_WINVPREI.close();
			if (m_ARTIKEL != null && m_ARTIKEL.isValid()) m_ARTIKEL.close();
			if (m_ARTDAT != null && m_ARTDAT.isValid()) m_ARTDAT.close();
			if (m_FIL_PREI != null && m_FIL_PREI.isValid()) m_FIL_PREI.close();
			if (m_PREISGRP != null && m_PREISGRP.isValid()) m_PREISGRP.close();
			if (m_MANPRGR != null && m_MANPRGR.isValid()) m_MANPRGR.close();

		}	// closeDateien


		/// <summary>
		/// Returns true at once when any instance already holds a lock stream, whatever its ID,
		/// because s_fs is static.
		/// </summary>
		public bool sperre()
		{
		
			if (!Persistent)
			{
				return false;
			}

			if (s_fs != null)
			{
				return true;
			}

			// The lock file name uses the ID read from the current WINVPLST row, so the handle
			// must be open and positioned; seekIt(false) seeks only if it had to open the file.
			if (this.seekIt(false) != TaldeVik.DBCode.__r4success)
			{
				return false;
			}
		
			try
			{
				// FileShare.Read lets others open the file for reading but not for writing, which
				// werSperrt uses to detect the lock; an IOException here means someone else
				// already holds it.
				s_fs = new System.IO.FileStream(TaldeVik.DBCode.GetUSER() + "INVPREI" + m_WINVPLST.GetStr("ID") + ".LOCK", System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.Read);
			}
			catch (System.IO.IOException)
			{
				return false;
			}
			s_writer = new System.IO.BinaryWriter(s_fs);
			// The current user's ID is written so werSperrt can report who holds the lock; Flush
			// puts it into the file while the stream stays open.
			s_writer.Write(((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId());
			s_writer.Flush();
			s_owner = this;
			
			return true;

		}	// sperre


		/// <summary>
		/// Releases the static lock regardless of which instance took it and deletes the lock file;
		/// on an object that is not Persistent it does nothing.
		/// </summary>
		public void entsperre()
		{

			if(Persistent)
			{
				
				if (s_writer != null)
				{
					s_writer.Close();
					s_writer = null;
				}
				if (s_fs != null)
				{
					s_fs.Close();
					System.IO.File.Delete(s_fs.Name);
					s_fs = null;
					s_owner = null;
				}
				
			}	// if Persistent

		}	// entsperre


		/// <summary>
		/// Returns 0 when no lock file exists or nobody holds it, -1 when it is held but cannot be
		/// read, and otherwise the user ID stored in it. Because sharing rules apply within one
		/// process too, a lock held by this process reports its own user.
		/// </summary>
		public int werSperrt()
		{
		
			System.IO.FileStream pfs = null;
			// Forced seek, because the ID in the file name is read from the current row; without a
			// row the method reports 0.
			if (this.seekIt(true) != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}
			try
			{
				// Opening for ReadWrite fails while a holder has restricted sharing to Read as
				// sperre does, so success means the file exists but nobody holds it.
				pfs = new System.IO.FileStream(TaldeVik.DBCode.GetUSER() + "INVPREI" + m_WINVPLST.GetStr("ID") + ".LOCK", System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite);
				pfs.Close();
				return 0;
			}
			catch (System.IO.FileNotFoundException)
			{
				// No file means never locked or already unlocked.
				return 0;
			}
			catch (System.IO.IOException)
			{
			}

			try
			{
				// Asks only for read access and shares ReadWrite, which is compatible with the
				// holder's ReadWrite stream opened with FileShare.Read.
				pfs = new System.IO.FileStream(TaldeVik.DBCode.GetUSER() + "INVPREI" + m_WINVPLST.GetStr("ID") + ".LOCK", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite);
			}
			catch (System.IO.FileNotFoundException)
			{
				return 0;
			}
			catch (System.IO.IOException)
			{
				return -1;
			}
			
			System.IO.BinaryReader pbr = null;

			try
			{
				pbr = new System.IO.BinaryReader(pfs);
				// Reads a 32-bit integer from the start of the file, where sperre wrote the user
				// ID.
				return pbr.ReadInt32();
			}
			finally
			{
				if (pbr != null)
				{
					pbr.Close();
				}

				if (pfs != null)
				{
					pfs.Close();
				}
			}

		}	// werSperrt


		#endregion METHODEN



		#region BEDINGTE METHODEN

		public int getId() { return getId(false); }
		
		
		/// <summary>
		/// A cached positive ID is returned unless bRefresh is set. Otherwise the ID is re-read
		/// from the current or, with bRefresh, freshly sought row; since seekIt searches by m_iId,
		/// a missing ID yields 0.
		/// </summary>
		public int getId(bool bRefresh)
		{

			if(!bRefresh && m_iId > 0)
			{
				return m_iId;
			}

			if (!Persistent)
			{
				return 0;
			}

			if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
			{
				return 0;
			}

			m_iId = m_WINVPLST.GetInt("ID");

			return m_iId;

		}	// getId


		public string getName() { return getName(false); }


		/// <summary>
		/// null means not cached. The result is always a copy; unpersisted objects and failed seeks
		/// give an empty string, not null.
		/// </summary>
		public string getName(bool bRefresh)
		{

			if(!bRefresh && m_strName != null)
			{
				return string.Copy(m_strName);
			}

			if (!Persistent)
			{
				return new string(' ', 0);
			}

			if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
			{
				return new string(' ', 0);
			}

			m_strName = m_WINVPLST.GetStr("NAME");

			return string.Copy(m_strName);

		}	// getName

		public string getText() { return getText(false); }


		/// <summary>
		/// Same scheme as getName, for the TEXT column.
		/// </summary>
		public string getText(bool bRefresh)
		{

			if(!bRefresh && m_strText != null)
			{
				return string.Copy(m_strText);
			}

			if (!Persistent)
			{
				return new string(' ', 0);
			}

			if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
			{
				return new string(' ', 0);
			}

			m_strText = m_WINVPLST.GetStr("TEXT");

			return string.Copy(m_strText);

		}	// getText


		public DateTime getPreisDatum() { return getPreisDatum(false); }


		/// <summary>
		/// MaxValue counts as not cached, so an unset date is looked up in the file on each call,
		/// and a blank date there still comes back as MaxValue.
		/// </summary>
		public DateTime getPreisDatum(bool bRefresh)
		{

			if(!bRefresh && m_dtPreisDatum != DateTime.MaxValue)
			{
				return m_dtPreisDatum;
			}

			if (!Persistent)
			{
				return DateTime.MaxValue;
			}

			if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
			{
				return DateTime.MaxValue;
			}

			m_dtPreisDatum = m_WINVPLST.GetDatum("PREISDATUM");
			if (m_dtPreisDatum == DateTime.MinValue)
			{
				m_dtPreisDatum = DateTime.MaxValue;
			}

			return m_dtPreisDatum;

		}	// getPreisDatum


		public DateTime getStichtag() { return getStichtag(false); }


		/// <summary>
		/// Same scheme as getPreisDatum, for the STICHTAG column.
		/// </summary>
		public DateTime getStichtag(bool bRefresh)
		{

			if(!bRefresh && m_dtStichtag != DateTime.MaxValue)
			{
				return m_dtStichtag;
			}

			if (!Persistent)
			{
				return DateTime.MaxValue;
			}

			if (seekIt(bRefresh) != TaldeVik.DBCode.__r4success)
			{
				return DateTime.MaxValue;
			}

			m_dtStichtag = m_WINVPLST.GetDatum("STICHTAG");
			if (m_dtStichtag == DateTime.MinValue)
			{
				m_dtStichtag = DateTime.MaxValue;
			}

			return m_dtStichtag;

		}	// getStichtag


		public bool setName(string strName)
		{

			return this.setName(strName, true);
		
		}	// setName


		/// <summary>
		/// With bWrite false only the cache changes, and insert writes it later if not null;
		/// string.Copy throws on a null strName. Otherwise the row is locked, written and unlocked,
		/// and the cache changes only if Put succeeds. m_bLocked = true tells callers the failure
		/// was a lock conflict rather than a missing row or a failed Put.
		/// </summary>
		public bool setName(string strName, bool bWrite)
		{

			m_bLocked = false;

			bool bRetVal = true;

			if (!bWrite)
			{
				m_strName = string.Copy(strName);
				return bRetVal;
			}

			// seekIt(false) re-seeks only if it had to open the file; otherwise the write goes to
			// the row the handle already points at, so an earlier load or refreshing getter must
			// have positioned it.
			if (this.seekIt(false) != TaldeVik.DBCode.__r4success)
			{
				return false;
			}
		
			if (m_WINVPLST.HISLock() == false)
			{
				m_bLocked = true;
				return false;
			}

			if (m_WINVPLST.Put("NAME", strName) == TaldeVik.DBCode.__r4success)
			{
				m_strName = string.Copy(strName);			
			}
			else
			{
				bRetVal = false;
			}
		
			m_WINVPLST.unlock();			

			return bRetVal;

		}	// setName


		public bool setText(string strText)
		{

			return this.setText(strText, true);

		}	// setText


		/// <summary>
		/// Same flow as setName, for the TEXT column.
		/// </summary>
		public bool setText(string strText, bool bWrite)
		{

			m_bLocked = false;

			bool bRetVal = true;

			if (!bWrite)
			{
				m_strText = string.Copy(strText);
				return bRetVal;
			}

			if (this.seekIt(false) != TaldeVik.DBCode.__r4success)
			{
				return false;
			}
		
			if (m_WINVPLST.HISLock() == false)
			{
				m_bLocked = true;
				return false;
			}

			if (m_WINVPLST.Put("TEXT", strText) == TaldeVik.DBCode.__r4success)
			{
				m_strText = string.Copy(strText);			
			}
			else
			{
				bRetVal = false;
			}
		
			m_WINVPLST.unlock();			

			return bRetVal;

		}	// setText


		public bool setPreisDatum(DateTime dtPreisDatum)
		{

			return this.setPreisDatum(dtPreisDatum, true);
		
		}	// setPreisDatum


		/// <summary>
		/// Same flow as setName, for PREISDATUM; passing MaxValue with bWrite false marks the date
		/// unset in the cache, so insert will not write it.
		/// </summary>
		public bool setPreisDatum(DateTime dtPreisDatum, bool bWrite)
		{

			m_bLocked = false;

			bool bRetVal = true;

			if (!bWrite)
			{
				m_dtPreisDatum = dtPreisDatum;
				return bRetVal;
			}

			if (this.seekIt(false) != TaldeVik.DBCode.__r4success)
			{
				return false;
			}
		
			if (m_WINVPLST.HISLock() == false)
			{
				m_bLocked = true;
				return false;
			}

			if (m_WINVPLST.PutDatum("PREISDATUM", dtPreisDatum) == TaldeVik.DBCode.__r4success)
			{
				m_dtPreisDatum = dtPreisDatum;			
			}
			else
			{
				bRetVal = false;
			}
		
			m_WINVPLST.unlock();			

			return bRetVal;

		}	// setPreisDatum


		public bool setStichtag(DateTime dtStichtag)
		{

			return this.setStichtag(dtStichtag, true);
		
		}	// setStichtag


		/// <summary>
		/// Same flow as setPreisDatum, for STICHTAG.
		/// </summary>
		public bool setStichtag(DateTime dtStichtag, bool bWrite)
		{

			m_bLocked = false;

			bool bRetVal = true;

			if (!bWrite)
			{
				m_dtStichtag = dtStichtag;
				return bRetVal;
			}

			if (this.seekIt(false) != TaldeVik.DBCode.__r4success)
			{
				return false;
			}
		
			if (m_WINVPLST.HISLock() == false)
			{
				m_bLocked = true;
				return false;
			}

			if (m_WINVPLST.PutDatum("STICHTAG", dtStichtag) == TaldeVik.DBCode.__r4success)
			{
				m_dtStichtag = dtStichtag;			
			}
			else
			{
				bRetVal = false;
			}
		
			m_WINVPLST.unlock();			

			return bRetVal;

		}	// setStichtag


		public bool setLastUser(int iLastUser)
		{

			return this.setLastUser(iLastUser, true);
		
		}	// setLastUser
		

		public bool setLastUser(int iLastUser, bool bWrite)
		{

			m_bLocked = false;

			// Rejected before anything else, so -1 keeps meaning unset and m_bLocked stays false.
			if (iLastUser < 0)
			{
				return false;
			}

			bool bRetVal = true;

			if (!bWrite)
			{
				m_iLastUser = iLastUser;
				return bRetVal;
			}

			if (this.seekIt(false) != TaldeVik.DBCode.__r4success)
			{
				return false;
			}
		
			if (m_WINVPLST.HISLock() == false)
			{
				m_bLocked = true;
				return false;
			}

			// Builds a pattern like "{0:D06}" from the field length, so with length 6 user 42 is
			// stored as "000042".
			string strFormat = System.String.Format("{{0:D0{0}}}", m_WINVPLST.GetFeldLen("LASTUSER"));
			if (m_WINVPLST.Put("LASTUSER", String.Format(strFormat, iLastUser)) == TaldeVik.DBCode.__r4success)
			{
				m_iLastUser = iLastUser;			
			}
			else
			{
				bRetVal = false;
			}
		
			m_WINVPLST.unlock();			

			return bRetVal;

		}	// setLastUser


		public bool setLastUser()
		{

			return this.setLastUser(true);
		
		}	// setLastUser


		public bool setLastUser(bool bWrite)
		{

			// Takes the ID of the user object returned by USR_HisMandant.Exemplar().
			return this.setLastUser(((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId(), bWrite);

		}	// setLastUser


		/// <returns>0: erfolgreich, &lt;0: ein Fehler ist aufgetreten, &gt;0: abgebrochen</returns>
		public int sicherePreise(DateTime dtDatum, HISForm.Tools.AI_WaitForm wait)
		{

			// Old rows are deleted first, then schreibePreise runs for every non-deleted ARTIKEL
			// row in IARTNR order. On an error or a cancel the finally block deletes what was
			// written; only a complete run stores dtDatum as the price date.
			int iRetVal = 0;
			if (!Persistent)
			{
				return -1;
			}

			if (loeschePreise() != TaldeVik.DBCode.__r4success)
			{
				return -1;
			}

			try
			{
				if (m_ARTIKEL == null) m_ARTIKEL = new DBDatei("ARTIKEL");

				// If ARTIKEL cannot be opened, the loop is skipped and iRetVal stays 0, so the
				// method returns 0 with the old prices deleted and the date unchanged.
				if (m_ARTIKEL.isValid())
				{
                    m_ARTIKEL.select("IARTNR");

					if (wait != null)
					{
						wait.Minimum = 0;
						// recCount includes deleted rows, and stepIt runs for them too, so the bar
						// reaches Maximum while the message counter counts only live articles.
						wait.Maximum = m_ARTIKEL.recCount();
						wait.Step = 1;
						wait.Value = 0;
					}
					string strMeldText = DBCode.DBGetText(104, 1, 6);
					int iCount = 0;

					m_ARTIKEL.top();
					while (!m_ARTIKEL.eof())
					{
						if (!m_ARTIKEL.deleted())
						{
							if (wait != null)
							{
								wait.MeldText = String.Format(strMeldText, ++iCount);
								if (wait.Cancelled)
								{
									// A cancel yields 1, which also triggers the cleanup in
									// finally.
									iRetVal = 1;
									break;
								}
							}

							try
							{
								if (!schreibePreise(m_ARTIKEL.GetStr("IARTNR")))
								{
									iRetVal = -1;
									break;
								}
							}
							catch (System.ApplicationException)
							{
								// iRetVal is set before rethrowing so the finally block still
								// deletes the partial rows.
								iRetVal = -1;
								throw;
							}
						}

						m_ARTIKEL.skip();
						
                        if (wait != null)
						{
							wait.stepIt();
						}
					}

					if (iRetVal == 0)
					{
						// Writes the date straight to WINVPLST, since the single-argument overload
						// uses bWrite true.
						setPreisDatum(dtDatum);
					}

				} // if

			}
			finally
			{
				if (iRetVal != 0)
				{
					// Removes the rows written before the failure or the cancel.
					loeschePreise();
				}
			}

			return iRetVal;

		}	// sicherePreise

		#endregion BEDINGTE METHODEN


		#region STATISCHE METHODEN

    
        /// <summary>
        /// Appends a WINVPLST row with the cached values and returns its ID: 0 if the file cannot
        /// be opened, getNextID returns 0 or the append fails, and -1 if the counter is not valid.
        /// </summary>
        public int insert()
        {

		
			// Datenbankdatei öffnen

			if (m_WINVPLST == null)
			{
				m_WINVPLST = new DBDatei("WINVPLST");
			}

			if (!m_WINVPLST.isValid())
			{
				m_WINVPLST.OpenDatei("WINVPLST");
			}
			if (!m_WINVPLST.isValid())
			{
				return 0;
			}

			
			// Automatic AZ writing is switched off so the row is written by SchreibeAZ below; the
			// previous setting is restored in finally.
			bool bMemAZStatus = m_WINVPLST.SetAutoAZ(false);
			
			try
			{

				// Die Datei mit dem Primärschlüssel auswählen

				m_WINVPLST.select("WINVPLST");


				// Den Zähler sperren 

				using (AI_Zaehler zTmp = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.INVPREIS, true))
				{
					// getNextID is only called after the INVPREIS counter was obtained with its
					// lock flag; an invalid counter returns -1 before any row is added.
					if (!zTmp.istGueltig())
					{
						return -1;
					}

					m_iId = getNextID();
					if (m_iId > 0)
					{

						// Den neuen Satz anhängen					

						if (m_WINVPLST.NeuAppend() != DBCode.__r4success)
						{
							m_iId = 0;
						}
						else
						{

							// ID is zero-padded to the field width, so 7 with width 4 becomes
							// "0007", the same form seekIt searches for.
							string strFormat = System.String.Format("{{0:D0{0}}}", m_WINVPLST.GetFeldLen("ID"));
							m_WINVPLST.Put("ID", String.Format(strFormat, m_iId));
							m_WINVPLST.flush();
					
							m_bIstPersistent = true;
			
							// Only values set beforehand (non-null, not MaxValue) are written;
							// unset ones are left as the append created them.
							if (m_strName != null)
							{
								m_WINVPLST.Put("NAME", m_strName);
							}
							if (m_strText != null)
							{
								m_WINVPLST.Put("TEXT", m_strText);
							}
							if (m_dtPreisDatum != DateTime.MaxValue)
							{
								m_WINVPLST.PutDatum("PREISDATUM", m_dtPreisDatum);
							}
							if (m_dtStichtag != DateTime.MaxValue)
							{
								m_WINVPLST.PutDatum("STICHTAG", m_dtStichtag);
							}

							// LASTUSER is the current user, not m_iLastUser.
							int iLastUser = ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId();
							if (iLastUser >= 0)
							{
								strFormat = String.Format("{{0:D0{0}}}", m_WINVPLST.GetFeldLen("LASTUSER"));
								m_WINVPLST.Put("LASTUSER", String.Format(strFormat, iLastUser));
							}

							m_WINVPLST.SchreibeAZ();
							m_WINVPLST.unlock();
						}

					} // if

					zTmp.UnLockZaehler();
				} // using

			}
			finally
			{
				m_WINVPLST.SetAutoAZ(bMemAZStatus);
			}

			return m_iId;

		}	// insert


		/// <summary>
		/// Deletes the prices, then the WINVPLST row, and resets the object on success. getId(true)
		/// re-reads the ID from the file, so an object whose row cannot be found returns false
		/// without deleting anything.
		/// </summary>
		public bool loesche()
		{

			int iId = getId(true);

			if (iId <= 0)
			{
				return false;
			}

			bool bRetVal = false;

			if (loeschePreise() != TaldeVik.DBCode.__r4success)
			{
				bRetVal = false;
			}
			else
			{
				bRetVal = true;
				m_WINVPLST.select("WINVPLST");
				string strFormat = System.String.Format("{{0:D0{0}}}", m_WINVPLST.GetFeldLen("ID"));

				// If the seek misses, bRetVal stays true: a row that is already gone counts as
				// deleted.
				if (m_WINVPLST.HISHartSeek(String.Format(strFormat, iId)) == DBCode.__r4success)
				{
					if (m_WINVPLST.HISLock())
					{
						m_WINVPLST.LoeschSatz();
						m_WINVPLST.unlock();
					}
					else
					{
						// A lock conflict keeps the header row, though its price rows are already
						// removed at this point.
						bRetVal = false;
					}
				}
			}

			if (bRetVal)
			{
				this.reset();
			}

			return bRetVal;

		}	// loesche


		/// <summary>
		/// Scans every WINVPLST row and compares trimmed names with ordinal, case-sensitive
		/// equality. Returns true with iId = -1 when none matches, false with the matching row's ID
		/// when taken, and false with iId = -1 when the file cannot be opened. strName must not be
		/// null.
		/// </summary>
		public static bool istNameFrei(string strName, ref int iId)
		{

			using (DBDatei pDB = new DBDatei("WINVPLST"))
			{
				if (!pDB.isValid())
				{
					iId = -1;
					return false;
				}

				pDB.select("WINVPLST");
				pDB.HISTop();

				string strPara = strName.Trim();
				while (!pDB.eof())
				{
					if (pDB.GetStr("NAME").Trim() == strPara)
					{
						iId = pDB.GetInt("ID");
						return false;
					}
					pDB.HISSkip();
				}

				iId = -1;

				return true;
			}

		}	// istNameFrei


        /// <summary>
        /// Builds one object per row in WINVPLST index order through the protected row constructor,
        /// and an empty array when the file cannot be opened. The objects keep only copied values,
        /// not pDB.
        /// </summary>
        public static AI_InvBewPreis[] getInvBewPreisListe()
		{

			ArrayList al = new ArrayList();

			using (DBDatei pDB = new DBDatei("WINVPLST"))
			{
				if (pDB.isValid())
				{
					pDB.select("WINVPLST");
					pDB.HISTop();
					while (!pDB.eof())
					{
						al.Add(new AI_InvBewPreis(pDB));
						pDB.HISSkip();
					}
					pDB.close();
				}
			}

			AI_InvBewPreis[] ret = new AI_InvBewPreis[al.Count];
			for (int i = 0; i < al.Count; ++i)
			{
				ret[i] = (AI_InvBewPreis)al[i];
			}

			return ret;

		}	// getInvBewPreisListe

	    
        /// <summary>
        /// Returns the DBCode result of positioning m_WINVPLST on the row for m_iId, or -1 when
        /// there is no ID or the file stays invalid. A keyed seek runs when bForceIt is set or the
        /// file had to be opened here; otherwise the handle is assumed to sit on this row and
        /// success is returned without moving it.
        /// </summary>
        protected int seekIt(bool bForceIt)
        {
            bool bMustClose = false;
            int iRetVal = TaldeVik.DBCode.__r4success;

            if (m_iId <= 0)
            {
                return -1;
            }

            if (m_WINVPLST == null)
            {
                // Created without a file name; OpenDatei below supplies it.
                m_WINVPLST = new DBDatei();
            }

            if (!m_WINVPLST.isValid())
            {
                iRetVal = m_WINVPLST.OpenDatei("WINVPLST");
                if (iRetVal == DBCode.__r4success)
                {
                    bMustClose = true;
                }
                else
                {
                    return iRetVal;
                }
            }

            if (!m_WINVPLST.isValid())
            {
                return -1;
            }

            if (bMustClose || bForceIt)
            {
                iRetVal = m_WINVPLST.select("WINVPLST");
                if (iRetVal != DBCode.__r4success)
                {
                    return iRetVal;
                }

                // The key is the ID zero-padded to the field length, as insert stored it.
                string strFormat = System.String.Format("{{0:D0{0}}}", m_WINVPLST.GetFeldLen("ID"));

                iRetVal = m_WINVPLST.HISHartSeek(String.Format(strFormat, m_iId));
            }

            return iRetVal;

        }	// seekIt


		/// <summary>
		/// Eine neue ID berechnen. 
		/// </summary>
		/// <returns>
		/// 0: ein Fehler ist aufgetreten - 0 ist aber keine zulässige Id<BR/>
		/// sonst: eine gültige ID
		/// </returns>
		protected int getNextID()
		{
			int iRetVal = 0;
			// A separate handle, so the caller's position in WINVPLST is not moved.
			DBDatei pDB = new DBDatei("WINVPLST");

			if (!pDB.isValid())
			{
				return 0;
			}
			pDB.select("WINVPLST");
			// An empty file, or a deleted last row, starts numbering at 1.
			if (pDB.bottom() != DBCode.__r4success || pDB.deleted())
			{
				iRetVal = 1;
			}
			else
			{
				string strVal = pDB.GetStr("ID");
				// A blank ID leaves iRetVal at 0, the error value.
				if (strVal.Trim() != string.Empty)
				{
					// Largest ID the field can hold: width 4 gives 10^4 - 1 = 9999.
					int iMax = Convert.ToInt32(Math.Pow(10, pDB.GetFeldLen("ID")) - 1);

					iRetVal = Convert.ToInt32(strVal) + 1;
			
					if (iRetVal > iMax)
					{
						// Lücken suchen
						pDB.HISTop();
						if (!pDB.eof())
						{
							int i = 0;
							int iPre = 0;
							do
							{
								i = Convert.ToInt32(pDB.GetStr("ID"));

								// Wenn iMax = 9999 ist, könnte man jetzt im Grunde in die erste
								// Lücke springen, die größer als aktuelle Nummer +1 ist. Dann
								// wäre aber bei 9999 u.U. wieder die Grenze erreicht und man fängt
								// von vorne an.
								// Die folgende Zeile bewirkt eine solche Suche. Der Nachteil ist,
								// dass bei erreichen der 9999 nacheinander die noch freien Zahlen
								// verwendet werden. Man kann also im worst case 10000 Rechnungen
								// mit dem gleichen Datum haben. Der Vorteil ist, dass diese aufeinander
								// folgend sind. Im best case hat man eine Lücke und man behält die aufeinander
								// folgenden Nummern. 
								if (i > iPre + 1)
								{
									// Example: with IDs 1, 2, 5 the check fires at i = 5 with iPre
									// = 2 and returns 3; if the first ID is 3, 1 is returned.
									// Without any gap the loop ends and iRetVal keeps the last ID
									// + 1, above iMax.
									iRetVal = iPre + 1;
									break;
								}
							
								iPre = i;
								pDB.HISSkip();
							} while(!pDB.eof());

						}
					}	// if
				}	// if			
			}	// else

			pDB.close();
			pDB.Dispose();

			return iRetVal;

		}	// getNextID


		#endregion STATISCHE METHODEN


		#region PRIVATE METHODEN

        /// <summary>
        /// Appends WINVPREI rows under this ID for one article: one per MANPRGR row of each
        /// mandant, one PREISGRP row if some mandant had none, and one per FIL_PREI row with a
        /// valid filiale. Returns false as soon as a file is unavailable or an append fails,
        /// leaving rows already written in place; sicherePreise removes them.
        /// </summary>
        protected bool schreibePreise(string strIArtNr)
        {
            bool bMemAZStatus = false;

            if (m_WINVPREI == null) m_WINVPREI = new DBDatei("WINVPREI");
            if (m_FIL_PREI == null) m_FIL_PREI = new DBDatei("FIL_PREI");
            if (m_MANPRGR == null) m_MANPRGR = new DBDatei("MANPRGR");
            if (m_PREISGRP == null) m_PREISGRP = new DBDatei("PREISGRP");

            if (!m_WINVPREI.isValid()
                || !m_FIL_PREI.isValid()
                || !m_MANPRGR.isValid()
                || !m_PREISGRP.isValid())
            {
                return false;
            }

            m_MANPRGR.select("MANPRGR");
            m_PREISGRP.select("PREISGRP");
            m_FIL_PREI.select("FIL_PREI");
            m_WINVPREI.select("WINVPREI");

            // Same AZ handling as insert; the finally block restores the state only if the file is
            // still valid.
            bMemAZStatus = m_WINVPREI.SetAutoAZ(false);

            try
            {
                string strFormat = String.Format("{{0:D0{0}}}", m_WINVPREI.GetFeldLen("ID"));
                string strID = String.Format(strFormat, m_iId);
                // This one filiale value from the settings goes into every mandant and price-group
                // row; filiale rows use their own number.
                string strFilialen = AI_Einstellungen.SumZeiFIL();

                // Für jeden Mandanten nach Preisen suchen
                AI_Mandant[] cObjs = AI_Mandant.getObjList();
                bool bMandPreiseGefunden = false;    // für mindestens einen Mandanten fehlen Preise
                foreach (AI_Mandant cMandant in cObjs)
                {
                    // The key is mandant number followed by article number. The do-while writes
                    // the first match before checking, then continues while MANDANT and IARTNR
                    // stay the same.
                    if (m_MANPRGR.HISSeek(cMandant.getNummer() + strIArtNr) == DBCode.__r4success)
                    {
                        do
                        {
                            if (m_WINVPREI.NeuAppend() != DBCode.__r4success)
                            {
                                return false;
                            }
                            m_WINVPREI.Put("ID", strID);
                            m_WINVPREI.Put("MANDANT", cMandant.getNummer());
                            m_WINVPREI.Put("WAEHRUNG", m_MANPRGR.GetStr("MWAEHRUNG"));
                            m_WINVPREI.Put("IARTNR", strIArtNr);
                            m_WINVPREI.Put("FILIALE", strFilialen);
                            m_WINVPREI.Put("GRUPPE", m_MANPRGR.GetStr("GRUPPE"));
                            m_WINVPREI.Put("GRVON", m_MANPRGR.GetInt("GRVON"));
                            m_WINVPREI.Put("GRBIS", m_MANPRGR.GetInt("GRBIS"));
                            m_WINVPREI.Put("EKBRUTTO", m_MANPRGR.GetDouble("MEK_PREIS"));
                            m_WINVPREI.Put("EKNETTO", m_MANPRGR.GetDouble("MRED_SKONT"));
                            m_WINVPREI.Put("MEKB", m_MANPRGR.GetDouble("MMISCHEKB"));
                            m_WINVPREI.Put("MEKN", m_MANPRGR.GetDouble("MMISCHEKN"));

                            // Wert aber VK3 vor VK2 vor VK1
                            int iAktivPreisNr = AI_PreisGrp.getAktivPreisNr(m_MANPRGR.GetStr("PR_AKTIV"));
                            // Active price 3 or 2 selects VK3 or VK2, and any other number falls
                            // back to VK1; VK1 is stored on its own in every case. The same choice
                            // is made for price-group and filiale rows.
                            if (iAktivPreisNr == 3)
                            {
                                m_WINVPREI.Put("VK", m_MANPRGR.GetDouble("MVK3"));
                            }
                            else if (iAktivPreisNr == 2)
                            {
                                m_WINVPREI.Put("VK", m_MANPRGR.GetDouble("MVK2"));
                            }
                            else
                            {
                                m_WINVPREI.Put("VK", m_MANPRGR.GetDouble("MVK1"));
                            }
                            m_WINVPREI.Put("VK1", m_MANPRGR.GetDouble("MVK1"));

                            m_WINVPREI.SchreibeAZ();
                            m_WINVPREI.unlock();

                            m_MANPRGR.HISSkip();
                        } while (m_MANPRGR.GetStr("MANDANT") == cMandant.getNummer() &&
                                 m_MANPRGR.GetStr("IARTNR") == strIArtNr);
                    }
                    else
                    {
                        bMandPreiseGefunden = true;
                    }
                }

                // Haben wir für einen Artikel keine Preise im Manant gefunden
                // und gibt es die Preisgruppe für diesen Artikel, dann setzen wir
                // die Preisgruppen für diesen Artikel
                if (bMandPreiseGefunden && m_PREISGRP.HISSeek(strIArtNr) == DBCode.__r4success)
                {
                    if (m_WINVPREI.NeuAppend() != DBCode.__r4success)
                    {
                        return false;
                    }
                    m_WINVPREI.Put("ID", strID);
                    // The fallback row has mandant 0 and takes the main mandant's currency.
                    m_WINVPREI.PutZero("MANDANT", 0);
                    m_WINVPREI.Put("WAEHRUNG", AI_Mandant.HauptMandantObj.getWaehrung());
                    m_WINVPREI.Put("IARTNR", strIArtNr);
                    m_WINVPREI.Put("FILIALE", strFilialen);

                    m_WINVPREI.Put("GRUPPE", m_PREISGRP.GetStr("GRUPPE"));
                    m_WINVPREI.Put("GRVON", m_PREISGRP.GetInt("GRVON"));
                    m_WINVPREI.Put("GRBIS", m_PREISGRP.GetInt("GRBIS"));
                    m_WINVPREI.Put("EKBRUTTO", m_PREISGRP.GetDouble("EK_PREIS"));
                    m_WINVPREI.Put("EKNETTO", m_PREISGRP.GetDouble("RED_SKONTO"));
                    m_WINVPREI.Put("MEKB", m_PREISGRP.GetDouble("MISCHEKB"));
                    m_WINVPREI.Put("MEKN", m_PREISGRP.GetDouble("MISCHEKN"));

                    // Wert aber VK3 vor VK2 vor VK1
                    int iAktivPreisNr = AI_PreisGrp.getAktivPreisNr(m_PREISGRP.GetStr("PR_AKTIV"));
                    if (iAktivPreisNr == 3)
                    {
                        m_WINVPREI.Put("VK", m_PREISGRP.GetDouble("VK3"));
                    }
                    else if (iAktivPreisNr == 2)
                    {
                        m_WINVPREI.Put("VK", m_PREISGRP.GetDouble("VK2"));
                    }
                    else
                    {
                        m_WINVPREI.Put("VK", m_PREISGRP.GetDouble("VK1"));
                    }
                    m_WINVPREI.Put("VK1", m_PREISGRP.GetDouble("VK1"));

                    m_WINVPREI.SchreibeAZ();
                    m_WINVPREI.unlock();

                }

                // Jetzt für einen Artikel Lowlevels für alle Filialen
                if (m_FIL_PREI.HISSeek(strIArtNr) == DBCode.__r4success)
                {
                    using (AI_PreisGrp cPreisGrp = new AI_PreisGrp())
                    {
                        // Runs while rows belong to this article; rows whose filiale is invalid
                        // are skipped but still stepped past.
                        while (!m_FIL_PREI.eof() && (strIArtNr == m_FIL_PREI.GetStr("IARTNR")))
                        {
                            string strFil = m_FIL_PREI.GetStr("FILIALE");
                            AI_Filiale cFiliale = AI_Filiale.getObject(strFil);
                            if (cFiliale.istGueltig())
                            {
                                if (m_WINVPREI.NeuAppend() != DBCode.__r4success)
                                {
                                    return false;
                                }
                                m_WINVPREI.Put("ID", strID);
                                m_WINVPREI.Put("IARTNR", strIArtNr);
                                m_WINVPREI.Put("FILIALE", strFil);
                                m_WINVPREI.Put("MANDANT", cFiliale.getMandant());
                                // A blank filiale currency falls back to its mandant's currency.
                                string strFilWaehrung = cFiliale.getWaehrung().Trim();
                                if (strFilWaehrung == String.Empty)
                                {
                                    strFilWaehrung = cFiliale.getMandWaehrung();
                                }
                                m_WINVPREI.Put("WAEHRUNG", strFilWaehrung);

                                // Zu jeder Filiale muss die zugehörige Preisgruppe ermittelt werden
                                if (!cPreisGrp.IstPersistent || cPreisGrp.getGruppe() != m_FIL_PREI.GetStr("GRUPPE"))
                                {
                                    // The group is reloaded only when it differs from the previous
                                    // row's, so consecutive filialen in one group share a lookup.
                                    // GRVON and GRBIS come from it, and filiale rows get no EK
                                    // columns.
                                    cPreisGrp.loadPreisGrp(strIArtNr, m_FIL_PREI.GetInt("GRUPPE"), true);
                                }
                                // Preisgruppe
                                m_WINVPREI.Put("GRUPPE", m_FIL_PREI.GetStr("GRUPPE"));
                                m_WINVPREI.Put("GRVON", cPreisGrp.getGrVon());
                                m_WINVPREI.Put("GRBIS", cPreisGrp.getGrBis());

                                // Wert aber VK3 vor VK2 vor VK1
                                int iAktivPreisNr = AI_PreisGrp.getAktivPreisNr(m_FIL_PREI.GetStr("PR_AKTIV"));
                                if (iAktivPreisNr == 3)
                                {
                                    m_WINVPREI.Put("VK", m_FIL_PREI.GetDouble("VK3"));
                                }
                                else if (iAktivPreisNr == 2)
                                {
                                    m_WINVPREI.Put("VK", m_FIL_PREI.GetDouble("VK2"));
                                }
                                else
                                {
                                    m_WINVPREI.Put("VK", m_FIL_PREI.GetDouble("VK1"));
                                }
                                m_WINVPREI.Put("VK1", m_FIL_PREI.GetDouble("VK1"));

                                m_WINVPREI.SchreibeAZ();
                                m_WINVPREI.unlock();
                            }
                            m_FIL_PREI.HISSkip();
                        }  // while
                    } // using
                } // if

                return true;
            }
            finally
            {
                // Runs on every exit, including the early returns inside the loops.
                if (m_WINVPREI != null && m_WINVPREI.isValid())
                {
                    m_WINVPREI.SetAutoAZ(bMemAZStatus);
                }
            }

        }	// schreibePreise

	    
        /// <summary>
        /// Deletes every WINVPREI row carrying this object's ID and returns __r4success or -1. The
        /// walk starts at the seek position and stops at the first row with another ID or at end of
        /// file, so it relies on rows of one ID being adjacent in this index.
        /// </summary>
        protected int loeschePreise()
        {
            if (!Persistent)
            {
                return -1;
            }

            if (m_WINVPREI == null)
            {
                m_WINVPREI = new DBDatei("WINVPREI");
            }

            if (!m_WINVPREI.isValid())
            {
                return -1;
            }

            m_WINVPREI.select("WINVPREI");

            // Die Preise löschen
            int iRetVal = DBCode.__r4success;

            // Uses the cached ID when it is positive.
            int iId = getId();

            string strFormat = System.String.Format("{{0:D0{0}}}", m_WINVPREI.GetFeldLen("ID"));

            m_WINVPREI.HISSeek(String.Format(strFormat, iId));
            while (!m_WINVPREI.eof())
            {
                if (m_WINVPREI.GetInt("ID") != iId)
                {
                    break;
                }

                // The next record number is taken before deleting, and the loop then jumps to it
                // with go, so the walk does not depend on where the cursor stands after
                // LoeschSatz.
                int iRec = m_WINVPREI.recNo();
                int iNext = 0;
                if (m_WINVPREI.HISSkip() == DBCode.__r4success)
                {
                    iNext = m_WINVPREI.recNo();
                }
                m_WINVPREI.go(iRec);

                // A row that cannot be locked is kept, and the method reports failure.
                if (m_WINVPREI.HISLock())
                {
                    m_WINVPREI.LoeschSatz();
                    m_WINVPREI.unlock();
                }
                else
                {
                    iRetVal = -1;
                }
                // iNext 0 means HISSkip failed, so the loop ends after this row.
                if (iNext <= 0)
                {
                    break;
                }
                m_WINVPREI.go(iNext);
            }

            return iRetVal;

        }	// loeschePreise


		#endregion PRIVATE METHODEN


	}	// class AI_InvBewPreis

}	// namespace MiroRo.Inventur
