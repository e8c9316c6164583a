/*
 * Manages one stock-taking run: a header row in WINVENT, per-branch status rows in WINVFIL, saved
 * target stock in WINVSICH, counted stock in WINVAUFN and booking pairs in WINVBUCH. insert
 * creates the header and branch rows, sichereBestand snapshots article stock, counts arrive
 * through setAufnahmen, erzeugeIstBestand or addiereAnforderungen, and macheSollIstAbgleich books
 * count minus snapshot into article stock, which rollbackSollIstAbgleich reverses. Snapshot and
 * count changes also adjust the branch row's ANZSOLL or ANZIST totals. Table handles are shared
 * fields created on first use, so each method selects its index before seeking, and seekIt and
 * seekFiliale leave the header or branch row current.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Windows.Forms;

using MiroRo;
using TaldeVik;
using HisExc;
using HisUsr;
using MiroRo.Basisdaten;
using MiroRo.Drucken;
using MiroRo.Misc;
using MiroRo.Filter;
using MiroRo.Artikel;
using MiroRo.Umlagern;

namespace MiroRo.Inventur
{
	/*
	 * Diese Klasse bildet die Verkörperung des Objektes INVENT ab
	 * Die Klasse AI_InventurBest spiegelt den Inhalt des Artikelbestandes 
	 * wider, den der PC bei der Inventur halten soll.
     * Die Klasse AI_InventurNB spiegelt den Inhalt des Artikelbestandes 
     * wider, den das Notebook bei der Inventur halten soll.
	 * 
	 * Der Invebestand zerfällt somit in 3 Teile:
	 * 		Inventurrahmen, 
	 * 		Inventurbestand
     * 		Inventurnotebook
	 */
	public class AI_Inventur : AI_Modell
	{
		#region Static

		/// <summary>
		/// Lock-file stream shared by every instance in the process. While it is open, sperre
		/// returns true at once for any instance. Only entsperre, or reset on the instance whose
		/// sperre opened it, closes it.
		/// </summary>
		private static FileStream s_fs = null;
		/// <summary>
		/// Writer over s_fs that stores the locking user's id as a four-byte integer, which
		/// werSperrt reads back with ReadInt32.
		/// </summary>
		private static BinaryWriter s_writer = null;

		/// <summary>
		/// Name of the archive that exchangeData writes into, and reads from, the exchange
		/// directory.
		/// </summary>
		public static string StammZipName
		{
			get { return "Stamm.zip"; }
		}
		
		public static string AufnahmenNotebook
		{
			get { return "PPCINVNB.DBF"; }
		}

		/// <summary>
		/// Global ini switch INVENTUR/Sperren, read with a default of 1, so locking is on unless
		/// the entry holds 0 or less. When it is off, sperre always succeeds, entsperre does
		/// nothing and werSperrt reports 0. The setter stores "1" or "0".
		/// </summary>
		public static bool InventurSperren
		{
			get { return MiroRoNET.GetIniGlobal("INVENTUR", "Sperren", (int) 1) > 0; }
			set { MiroRoNET.SetIniGlobal((value) ? "1" : "0", "INVENTUR", "Sperren"); }
		}

		/// <summary>
		/// One branch's WINVFIL figures as returned by getFilialSichDat: the snapshot date, the
		/// match date and the target and counted piece totals. A branch without a row gets MinValue
		/// dates and zero totals.
		/// </summary>
		public struct structFilSichDat
		{
			public DateTime m_dtSich;
			public DateTime m_dtSollIst;
			public int m_iAnzSoll;
			public int m_iAnzIst;
		}

		#endregion // static

		#region Membervariables

		#region Inventur

		/// <summary>
		/// Key of the WINVENT header. 0 means no header is attached, and seekIt and seekFiliale
		/// then return -1 without touching any table.
		/// </summary>
		protected int m_iId;

		/// <summary>
		/// Cached header fields, each with a not-loaded marker set by reset: null for the strings,
		/// DateTime.MaxValue for the dates and 0 for the filter id. The getters read the table only
		/// while the marker is in place or when a refresh is asked for.
		/// </summary>
		protected string m_strName;
		protected string m_strText;

		protected DateTime m_dtStichtag;

		protected DateTime m_dtBestDatum;

		protected int m_iFilterId;

		/// <summary>
		/// -1 after reset, a value setLastUser never accepts, so it can only mean not loaded.
		/// </summary>
		protected int m_iLastUser;

		#endregion // Inventur

		#region Sonstige

		/// <summary>
		/// Cache from branch to ABGLEICH date. getAbgleichDatum fills it only for branches it
		/// finds, setAbgleichDatum updates it, and reset drops it.
		/// </summary>
		protected SortedList m_listAbgleichDat;
		/// <summary>
		/// Cache from branch to DIFFDRUCK date, filled by setDiffDruckDat and dropped by reset.
		/// </summary>
		protected SortedList m_listDiffDruckDat;

		#endregion // Sonstige

		#region Datenbankdateien

		/// <summary>
		/// Handles to the run's own tables. They start null and are created and opened on first use
		/// by whichever method needs them. They stay open across calls until closeDateien closes
		/// them or Dispose disposes them.
		/// </summary>
		protected DBDatei m_WINVENT;
		protected DBDatei m_WINVFIL;
		protected DBDatei m_WINVAUFN;
		protected DBDatei m_WINVSICH;
		protected DBDatei m_WINVBUCH;

		/// <summary>
		/// Handles read only by the korrigiereUm helpers while korrigiereSollBestand runs.
		/// </summary>
		protected DBDatei m_ART_EING;
		protected DBDatei m_VERKAUF;
		protected DBDatei m_RCKNAHME;
		protected DBDatei m_BKORRPRT;
		/// <summary>
		/// Transfer handles. Which of them korrigiereUmWV reads depends on the settings, and
		/// addiereAnforderungen also uses WV_KOPF and WV_POS.
		/// </summary>
		protected DBDatei m_WV_KOPF;
		protected DBDatei m_WV_POS;
		protected DBDatei m_UMLAGER;
		protected DBDatei m_UMBARLIS;
		protected DBDatei m_UMBAR;
		protected DBDatei m_UM_LIST;
		/// <summary>
		/// Handles read by korrigiereUmRekl.
		/// </summary>
		protected DBDatei m_RV_REKLA;
		protected DBDatei m_RV_FIL;

		#endregion // Datenbankdateien

		/// <summary>
		/// Settings object created by every constructor and disposed with the instance. It supplies
		/// the size count, the negative-stock switch and the transfer mode to the instance methods.
		/// </summary>
		protected AI_Einstellungen m_Einstellungen;

		/// <summary>
		/// True only on the instance whose sperre opened the static lock file. reset closes the
		/// static streams only when this is set, while entsperre closes them on any persistent
		/// instance.
		/// </summary>
		private bool m_bHaeltSperre = false;

		#endregion // Membervariables

		#region Konstruktoren

		/// <summary>
		/// Starts with every cached field at its not-loaded marker and no table open.
		/// </summary>
		public AI_Inventur()
		{
			reset();
			m_Einstellungen = new AI_Einstellungen();
		}

		/// <summary>
		/// Loads the header with the given key. If the key is missing, the object keeps it but
		/// holds no loaded fields.
		/// </summary>
		public AI_Inventur(int iID) : this()
		{
			if (load(iID))
				m_bIstPersistent = true;
		}

		/// <summary>
		/// Builds an instance from the row the caller has positioned WINVENT on, as
		/// getInventurenListe does. It reads the passed handle, not m_WINVENT, and marks the object
		/// persistent without seeking.
		/// </summary>
		protected AI_Inventur(DBDatei WINVENT) : this()
		{
			m_bIstPersistent = true;

			m_iId                  = WINVENT.GetInt("ID");

			m_strName              = WINVENT.GetStr("NAME");
			m_strText              = WINVENT.GetStr("TEXT");

			m_dtStichtag           = WINVENT.GetDatum("STICHTAG");

			m_dtBestDatum          = WINVENT.GetDatum("BESTDATUM");
			m_iFilterId            = WINVENT.GetInt("FILTERID");

			m_iLastUser            = WINVENT.GetInt("LASTUSER");
		}

		#endregion // Konstruktoren

		#region Methoden

		/// <summary>
		/// Reloads the header by key. An object already holding data is reset first, so values from
		/// an earlier run cannot survive, and the forced seek then reads every header field. When
		/// the key is not found, the cached fields stay at their markers while m_iId keeps the
		/// requested key.
		/// </summary>
		public bool load(int iID)
		{
			if (istPersistent(false) || m_iId > 0)
				reset();

			m_iId = iID;

			if (seekIt(true) == DBCode.__r4success)
			{
				m_bIstPersistent = true;

				m_iId                  = m_WINVENT.GetInt("ID");

				m_strName              = m_WINVENT.GetStr("NAME");
				m_strText              = m_WINVENT.GetStr("TEXT");

				m_dtStichtag           = m_WINVENT.GetDatum("STICHTAG");

				m_dtBestDatum          = m_WINVENT.GetDatum("BESTDATUM");
				m_iFilterId            = m_WINVENT.GetInt("FILTERID");
				
				m_iLastUser            = m_WINVENT.GetInt("LASTUSER");
			}

			return m_bIstPersistent;
		}

		public void reset()
		{
			init();
			m_iId				= 0;

			m_strName			= null;
			m_strText			= null;

			// DateTime.MaxValue is the not-loaded marker for both dates. insert skips writing
			// them, and the getters re-read the table while it is set.
			m_dtStichtag		= DateTime.MaxValue;

			m_dtBestDatum		= DateTime.MaxValue;
			m_iFilterId			= 0;

			m_iLastUser			= -1;

			m_listAbgleichDat	= null;
			m_listDiffDruckDat	= null;

			// The lock stream is static. Only a reset on the instance that took the lock frees
			// it.
			if (m_bHaeltSperre && s_writer != null)
			{
				s_writer.Close();
				s_writer = null;
			}
			if (m_bHaeltSperre && s_fs != null)
			{
				s_fs.Close();
				s_fs = null;
			}
			m_bHaeltSperre = false;

			// Closes the handles but keeps the objects, so the next method that needs a table
			// reopens it.
			closeDateien();
		}

        /// <summary>
        /// The finalizer passes false, so managed objects are left to their own finalizers.
        /// </summary>
        ~AI_Inventur()
        {
            Dispose(false);
        }

        /// <summary>
        /// On the disposing path, closes and disposes every table handle and the settings object.
        /// m_bDisposed is set on both paths, so a later call, including the finalizer's, does
        /// nothing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!m_bDisposed)
            {
                if (disposing)
                {
                    closeDateien();
                    if (m_WINVENT != null) m_WINVENT.Dispose();
                    if (m_WINVFIL != null) m_WINVFIL.Dispose();
                    if (m_WINVAUFN != null) m_WINVAUFN.Dispose();
                    if (m_WINVSICH != null) m_WINVSICH.Dispose();
                    if (m_WINVBUCH != null) m_WINVBUCH.Dispose();
                    if (m_ART_EING != null) m_ART_EING.Dispose();
                    if (m_VERKAUF != null) m_VERKAUF.Dispose();
                    if (m_RCKNAHME != null) m_RCKNAHME.Dispose();
                    if (m_BKORRPRT != null) m_BKORRPRT.Dispose();
                    if (m_WV_KOPF != null) m_WV_KOPF.Dispose();
                    if (m_WV_POS != null) m_WV_POS.Dispose();
                    if (m_UMLAGER != null) m_UMLAGER.Dispose();
                    if (m_UMBARLIS != null) m_UMBARLIS.Dispose();
                    if (m_UMBAR != null) m_UMBAR.Dispose();
                    if (m_UM_LIST != null) m_UM_LIST.Dispose();
                    if (m_RV_REKLA != null) m_RV_REKLA.Dispose();
                    if (m_RV_FIL != null) m_RV_FIL.Dispose();
                    if (m_Einstellungen != null) m_Einstellungen.Dispose();
                }

            }
            m_bDisposed = true;
        }

        /// <summary>
        /// Brings a header older than version 1.1 up to date. It adds a WINVFIL row for each filter
        /// branch that has none, recomputes both branch totals and stamps VERSION 1.1. Returns
        /// false only when the object is not persistent or the header is not found. A failed header
        /// lock still returns true and leaves the version unchanged, so the upgrade runs again on
        /// the next call.
        /// </summary>
        public bool aktualisiereVersion()
        {
            if (!istPersistent())
                return false;

            if (seekIt(false) != DBCode.__r4success)
                return false;

            if (m_WINVENT.GetDouble("VERSION") < 1.1)
            {
                MessageBox.Show(DBCode.DBGetText(26, 2, 2), "");
                // die neuen filterfelder in winvfil anlegen
                Cursor.Current = Cursors.WaitCursor;
                using (AI_FilterXt filter = getFilter(true))
                {
                    if (m_WINVFIL == null)
                        m_WINVFIL = new DBDatei("WINVFIL");
                    m_WINVFIL.select("WINVFIL");
                    // SetAutoAZ returns the previous setting, which is restored after the loop.
                    // While it is off, each new row is written by its own SchreibeAZ call.
                    bool autoAZ = m_WINVFIL.SetAutoAZ(false);
                    // Builds a zero-padded format from the field width so the key matches the
                    // fixed-width ID column: a width of 6 gives "{0:D06}", and id 42 becomes
                    // "000042". The same pattern recurs throughout the class.
                    string strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("ID") + "}";
                    string strID = string.Format(strFormat, getId());
                    strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("FILIALE") + "}";
                    foreach (string strFil in filter.getFilialen())
                    {
                        // Only branches with no row for this run get one. seekFiliale reuses
                        // m_WINVFIL and reselects the WINVFIL index on each call.
                        if (seekFiliale(strFil) != DBCode.__r4success)
                        {
                            if (m_WINVFIL.NeuAppend() == DBCode.__r4success)
                            {
                                m_WINVFIL.Put("ID", strID);
                                // The branch string is parsed as a number and padded to the
                                // FILIALE width, so "7" with width 3 is stored as "007". A
                                // non-numeric branch makes Convert.ToInt32 throw.
                                m_WINVFIL.Put("FILIALE", string.Format(strFormat, Convert.ToInt32(strFil)));
                                m_WINVFIL.SchreibeAZ();
                                m_WINVFIL.unlock();
                            }
                        }
                    }
                    m_WINVFIL.SetAutoAZ(autoAZ);
                }
                // Runs after the missing rows exist, so every branch of the filter gets fresh
                // totals.
                berechneFilSollIstFelderNeu();
                if (m_WINVENT.HISLock())
                {
                    m_WINVENT.Put("VERSION", 1.1);
                    m_WINVENT.unlock();
                }
                Cursor.Current = Cursors.WaitCursor;
            }
            return true;
        }

        /*
		 * Setzt den Filialbestand in der Datenbank neu (für VERSION < 1.1)
		 */
        public void berechneFilSollIstFelderNeu()
        {
            // Recomputes ANZSOLL and ANZIST for each WINVFIL row of this run by summing every size
            // column, BGR1 to BGRn, over the branch's WINVSICH and WINVAUFN rows. The totals are
            // overwritten, not added to: two snapshot rows holding sizes 2 and 3 and size 1 give
            // ANZSOLL 6. A branch row that cannot be locked keeps its old totals, and the method
            // returns silently if any table cannot be opened.
            if (!istPersistent())
                return;

            if (m_WINVFIL == null)
                m_WINVFIL = new DBDatei("WINVFIL");
            if (!m_WINVFIL.isValid() && (m_WINVFIL.OpenDatei("WINVFIL") != DBCode.__r4success))
                return;
            m_WINVFIL.select("WINVFIL");

            if (m_WINVSICH == null)
                m_WINVSICH = new DBDatei("WINVSICH");
            if (!m_WINVSICH.isValid() && (m_WINVSICH.OpenDatei("WINVSICH") != DBCode.__r4success))
                return;
            m_WINVSICH.select("WINVSFIL");

            if (m_WINVAUFN == null)
                m_WINVAUFN = new DBDatei("WINVAUFN");
            if (!m_WINVAUFN.isValid() && (m_WINVAUFN.OpenDatei("WINVAUFN") != DBCode.__r4success))
                return;
            m_WINVAUFN.select("WINVAUFL");

            int iMaxGroesse = AI_Einstellungen.MaxGroesse;
            int id = getId();
            string strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("ID") + "}";
            // Positions on the first branch row of this run. The loop stops at the first row with
            // another id, because the seek key is only the id prefix.
            m_WINVFIL.HISSeek(string.Format(strFormat, id));
            while (!m_WINVFIL.eof())
            {
                if (id != m_WINVFIL.GetInt("ID"))
                    break;
                if (m_WINVFIL.HISLock())
                {
                    string strFil = m_WINVFIL.GetStr("FILIALE");
                    int iSoll = 0;
                    strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";
                    // The key is the padded run id followed by the branch string exactly as stored
                    // in FILIALE, matching the WINVSFIL index. The loop ends once a row belongs to
                    // another run or branch.
                    m_WINVSICH.HISSeek(string.Format(strFormat, id) + strFil);
                    while (!m_WINVSICH.eof())
                    {
                        if (id != m_WINVSICH.GetInt("ID") || strFil != m_WINVSICH.GetStr("FILIALE"))
                            break;
                        for (int i = 1; i <= iMaxGroesse; i++)
                            iSoll += m_WINVSICH.GetInt(string.Format("BGR{0}", i));
                        m_WINVSICH.HISSkip();
                    }
                    m_WINVFIL.Put("ANZSOLL", iSoll);

                    int iIst = 0;
                    strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";
                    // Same walk over the counted rows, through the WINVAUFL index.
                    m_WINVAUFN.HISSeek(string.Format(strFormat, id) + strFil);
                    while (!m_WINVAUFN.eof())
                    {
                        if (id != m_WINVAUFN.GetInt("ID") || strFil != m_WINVAUFN.GetStr("FILIALE"))
                            break;
                        for (int i = 1; i <= iMaxGroesse; i++)
                            iIst += m_WINVAUFN.GetInt(string.Format("BGR{0}", i));
                        m_WINVAUFN.HISSkip();
                    }
                    m_WINVFIL.Put("ANZIST", iIst);
                    m_WINVFIL.unlock();
                }
                m_WINVFIL.HISSkip();
            }
        }

		/// <summary>
		/// With bRefresh, the header is reloaded from the table, which also discards every cached
		/// value. Without it, only the base class state is checked.
		/// </summary>
		public override bool istPersistent(bool bRefresh)
		{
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
		/// Closes only handles that are open. The objects stay, so this may be called at any time,
		/// repeatedly or before first use.
		/// </summary>
		public override void closeDateien()
		{
			if (m_WINVENT != null)	if (m_WINVENT.isValid()) m_WINVENT.close();
			if (m_WINVFIL != null)	if (m_WINVFIL.isValid()) m_WINVFIL.close();
			if (m_WINVAUFN != null)	if (m_WINVAUFN.isValid()) m_WINVAUFN.close();
			if (m_WINVSICH != null)	if (m_WINVSICH.isValid()) m_WINVSICH.close();
			if (m_WINVBUCH != null)	if (m_WINVBUCH.isValid()) m_WINVBUCH.close();

			//artikel
			if (m_ART_EING != null) if (m_ART_EING.isValid()) m_ART_EING.close();
			if (m_VERKAUF != null) 	if (m_VERKAUF.isValid()) m_VERKAUF.close();
			if (m_RCKNAHME != null) if (m_RCKNAHME.isValid()) m_RCKNAHME.close();
			if (m_BKORRPRT != null)	if (m_BKORRPRT.isValid()) m_BKORRPRT.close();

			//umlageren
			if (m_WV_KOPF != null) if (m_WV_KOPF.isValid()) m_WV_KOPF.close();
			if (m_WV_POS != null)  if (m_WV_POS.isValid())	m_WV_POS.close();
			if (m_UMLAGER != null) if (m_UMLAGER.isValid()) m_UMLAGER.close();
			if (m_UMBARLIS != null)if (m_UMBARLIS.isValid()) m_UMBARLIS.close();
			if (m_UMBAR != null)   if (m_UMBAR.isValid())   m_UMBAR.close();
			if (m_UM_LIST != null) if (m_UM_LIST.isValid()) m_UM_LIST.close();

			//reklas
			if (m_RV_REKLA != null)	if (m_RV_REKLA.isValid()) m_RV_REKLA.close();
			if (m_RV_FIL != null)	if (m_RV_FIL.isValid()) m_RV_FIL.close();
		}

		// Liefert false, wenn Inventurdaten schon gesperrt sind
		public bool sperre()
		{
			// When locking is on, creates the file INV<ID>.LOCK in the user directory and keeps it
			// open with FileShare.Read, so other processes can read the stored user id but cannot
			// open the file for writing. An IOException on open, as when another process holds the
			// file, returns false. A process that already holds any lock stream returns true
			// without opening another.
			if (!InventurSperren)
				return true;
			if (!Persistent)
				return false;
			if (s_fs != null)
				return true;

			// The file name uses the ID field read from the header, so the header must be found
			// first.
			if (seekIt(false) != DBCode.__r4success)
				return false;

			try
			{
				s_fs = new FileStream(DBCode.GetUSER() + "INV" + m_WINVENT.GetStr("ID") + ".LOCK", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read);
			}
			catch (IOException)
			{
				return false;
			}
			s_writer = new BinaryWriter(s_fs);
			// Stores the current user's id, which werSperrt returns to other processes. Flush puts
			// it on disk while the stream stays open.
			s_writer.Write(((USR_User) USR_HisMandant.Exemplar()).GetId());
			s_writer.Flush();
			m_bHaeltSperre = true;
			return true;
		}

		public void entsperre()
		{
			// Releases the lock file whenever the object is persistent, whether or not this
			// instance opened it. The file is deleted after its stream is closed, using the name
			// the closed stream still holds.
			if (!InventurSperren)
				return;
			if (Persistent)
			{
				if (s_writer != null)
				{
					s_writer.Close();
					s_writer = null;
				}
				if (s_fs != null)
				{
					s_fs.Close();
					File.Delete(s_fs.Name);
					s_fs = null;
				}
				m_bHaeltSperre = false;
			}
		}

		// Liefert die Id des Users, der die Inventurdaten gesperrt hat
		// 0 = Nicht gesperrt; -1 = ERROR
		public int werSperrt()
		{
			// Probes the lock file twice. Opening it for read and write succeeds only when no
			// holder is present, since the holder shares read access only; that success, or a
			// missing file, gives 0. If that open fails, a read-only open with full sharing is
			// allowed alongside the holder and yields the four-byte user id that sperre wrote. An
			// IOException there gives -1, as does a header that cannot be found.
			if (!InventurSperren)
				return 0;

			FileStream fs = null;
			// The forced seek makes sure the ID used in the file name belongs to this run.
			if (seekIt(true) != DBCode.__r4success)
				return -1;
			try
			{
				fs = new FileStream(DBCode.GetUSER() + "INV" + m_WINVENT.GetStr("ID") + ".LOCK", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
				fs.Close();
				return 0;
			}
			catch (FileNotFoundException)
			{
				return 0;
			}
			catch (IOException)
			{
				// Zugriff verweigert
			}
			try
			{
				fs = new FileStream(DBCode.GetUSER() + "INV" + m_WINVENT.GetStr("ID") + ".LOCK", FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
			}
			catch (FileNotFoundException)
			{
				return 0;
			}
			catch (IOException)
			{
				return -1;
			}

			BinaryReader r = null;
			try
			{
				r = new BinaryReader(fs);
				return r.ReadInt32();
			}
			finally
			{
				if (r != null)
					r.Close();
				if (fs != null)
					fs.Close();
			}
		}

		#region get...

		public int getId()
		{
			return getId(false);
		}

		/// <summary>
		/// Returns the cached key unless a refresh is asked for or no key is cached. The seek fails
		/// without a key, so an object that was never loaded yields 0.
		/// </summary>
		public int getId(bool bRefresh)
		{
			if (!bRefresh && m_iId > 0)
				return m_iId;

			if (!Persistent || (seekIt(bRefresh) != DBCode.__r4success))
				return 0;

			m_iId = m_WINVENT.GetInt("ID");

			return m_iId;
		}

		public string getName()
		{
			return getName(false);
		}

		/// <summary>
		/// Returns a copy of the cached name. When the header is unavailable it returns an empty
		/// string but leaves the cache null, so the next call tries the table again.
		/// </summary>
		public string getName(bool bRefresh)
		{
			if (!bRefresh && m_strName != null)
				return string.Copy(m_strName);

			if (!Persistent || (seekIt(bRefresh) != DBCode.__r4success))
				return "";

			m_strName = m_WINVENT.GetStr("NAME");

			return string.Copy(m_strName);
		}

		public string getText()
		{
			return getText(false);
		}

		/// <summary>
		/// Same caching rule as getName, for the TEXT field.
		/// </summary>
		public string getText(bool bRefresh)
		{
			if (!bRefresh && m_strText != null)
				return string.Copy(m_strText);

			if (!Persistent || (seekIt(bRefresh) != DBCode.__r4success))
				return "";

			m_strText = m_WINVENT.GetStr("TEXT");

			return string.Copy(m_strText);
		}

		public DateTime getStichtag()
		{
			return getStichtag(false);
		}

		/// <summary>
		/// Same caching rule for STICHTAG. DateTime.MaxValue is both the not-loaded marker and the
		/// result when the header is unavailable.
		/// </summary>
		public DateTime getStichtag(bool bRefresh)
		{
			if (!bRefresh && m_dtStichtag != DateTime.MaxValue)
				return m_dtStichtag;

			if (!Persistent || (seekIt(bRefresh) != DBCode.__r4success))
				return DateTime.MaxValue;

			m_dtStichtag = m_WINVENT.GetDatum("STICHTAG");

			return m_dtStichtag;
		}

		public DateTime getBestDatum()
		{
			return getBestDatum(false);
		}

		/// <summary>
		/// Same rule for BESTDATUM, which sichereBestand writes when it snapshots stock.
		/// </summary>
		public DateTime getBestDatum(bool bRefresh)
		{
			if (!bRefresh && m_dtBestDatum != DateTime.MaxValue)
				return m_dtBestDatum;

			if (!Persistent || (seekIt(bRefresh) != DBCode.__r4success))
				return DateTime.MaxValue;

			m_dtBestDatum = m_WINVENT.GetDatum("BESTDATUM");

			return m_dtBestDatum;
		}

		public int getFilterId()
		{
			return getFilterId(false);
		}

		/// <summary>
		/// Caches a positive filter id. 0 means none, and getFilter then returns null.
		/// </summary>
		public int getFilterId(bool bRefresh)
		{
			if (!bRefresh && m_iFilterId > 0)
				return m_iFilterId;

			if (!Persistent || (seekIt(bRefresh) != DBCode.__r4success))
				return 0;

			m_iFilterId = m_WINVENT.GetInt("FILTERID");
			
			return m_iFilterId;
		}

		/// <summary>
		/// Builds the filter that names the run's branches and articles, or returns null when the
		/// object is not persistent or has no filter id. The caller owns the result and must
		/// dispose it, as the using blocks in this class do.
		/// </summary>
		public AI_FilterXt getFilter(bool bWithLoadElem)
		{
			AI_FilterXt filter = null;
			if (Persistent)
			{
				int id = getFilterId();
				if (id > 0)
					filter = new AI_FilterXt(id, bWithLoadElem);
			}
			return filter;
		}

		/*
		 * Filialen mit ihren Anforderungsdaten
		 */
		public string[] getOffeneFilialen()
		{
			// Returns, in filter order, the branches whose stock has not been snapshotted yet:
			// those without a WINVFIL row and those whose ANGELEGT date is MinValue. The filter is
			// disposed in the finally block.
			AI_FilterXt filter = null;
			try
			{
				filter = new AI_FilterXt(getFilterId(), true);
				string[] strFil = filter.getFilialen();
				ArrayList fils = new ArrayList();
				foreach (string fil in strFil)
				{
					if ((seekFiliale(fil) != DBCode.__r4success)
						|| (m_WINVFIL.GetDatum("ANGELEGT") == DateTime.MinValue))
						fils.Add(fil);
				}
				strFil = new string[fils.Count];
				for (int i = 0; i < strFil.Length; i++)
					strFil[i] = (string) fils[i];

				return strFil;
			}
			finally
			{
				if (filter != null)
					filter.Dispose();
			}
		}

		public string[] getSichFilialen()
		{
			// auszählen
			int cnt = 0;
			// Counts first and fills second, so the array has exactly one slot per snapshotted
			// branch. The result follows SortedList key order, which compares strings, so "10"
			// comes before "9".
			SortedList list = getFilialSichDat();
			for (int i = 0; i < list.Count; i++)
			{
				if (((structFilSichDat) list.GetByIndex(i)).m_dtSich != DateTime.MinValue)
					cnt++;
			}

			// array bestücken
			string[] strFil = new string[cnt];
			int j = 0;
			for (int i = 0; i < list.Count; i++)
			{
				if (((structFilSichDat) list.GetByIndex(i)).m_dtSich != DateTime.MinValue)
				{
					strFil[j] = (string) list.GetKey(i);
					j++;
				}
			}

			return strFil;
		}

		/// <summary>
		/// Maps each filter branch to its WINVFIL figures, keyed by the branch string from the
		/// filter. SortedList.Add throws ArgumentException if the filter yields the same branch
		/// string twice.
		/// </summary>
		public SortedList getFilialSichDat()
		{
			SortedList list = new SortedList();
			AI_FilterXt filter = null;
			try
			{
				filter = new AI_FilterXt(getFilterId(), true);
				foreach (string strFil in filter.getFilialen())
				{
					structFilSichDat val;
					if (seekFiliale(strFil) == DBCode.__r4success)
					{
						val.m_dtSich = m_WINVFIL.GetDatum("ANGELEGT");
						val.m_dtSollIst = m_WINVFIL.GetDatum("ABGLEICH");
						val.m_iAnzSoll = m_WINVFIL.GetInt("ANZSOLL");
						val.m_iAnzIst = m_WINVFIL.GetInt("ANZIST");
					}
					else
					{
						val.m_dtSollIst = val.m_dtSich = DateTime.MinValue;
						val.m_iAnzSoll = 0;
						val.m_iAnzIst = 0;
					}
					list.Add(strFil, val);
				}
			}
			finally
			{
				if (filter != null)
					filter.Dispose();
			}
			return list;
		}

		public bool hatIstBestand(string strFil)
		{
			// Reports whether at least one counted row exists for this run and branch, by seeking
			// the id-plus-branch prefix on the WINVAUFL index. No OpenDatei call is made here, so
			// a handle that is not valid gives false.
			if (m_iId <= 0)
				return false;
			if (strFil == null || strFil.Trim() == string.Empty)
				return false;
			if (m_WINVAUFN == null)
				m_WINVAUFN = new DBDatei("WINVAUFN");
			if (!m_WINVAUFN.isValid())
				return false;
			m_WINVAUFN.select("WINVAUFL");
			int id = getId();
			string strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";
			return (m_WINVAUFN.HISSeek(string.Format(strFormat, id) + strFil) == DBCode.__r4success);
		}

		public bool hatSichBestand(string strFil)
		{
			// True only when the branch row has an ANGELEGT date that is neither MinValue nor
			// MaxValue.
			if (seekFiliale(strFil) == DBCode.__r4success)
			{
				DateTime dtSich = m_WINVFIL.GetDatum("ANGELEGT");
				if (dtSich != DateTime.MinValue && dtSich != DateTime.MaxValue)
					return true;
			}
			return false;
		}

		public DateTime getSichtagsDatum(string strFil)
		{
			// Returns ANGELEGT, or default(DateTime), which equals MinValue, when the branch row
			// is missing.
			if (seekFiliale(strFil) == DBCode.__r4success)
				return m_WINVFIL.GetDatum("ANGELEGT");
			return new DateTime();
		}

		/* 
		 * liefert den DatumsStempel zu WGR aus RTAG-Feldern aus WARTIKEL.DBF
		 */
		public DateTime getAbgleichDatum(string strFil)
		{
			// Reads the ABGLEICH date of the branch row in WINVFIL, through the cache.
			return getAbgleichDatum(strFil, false);
		}

		/// <summary>
		/// Answers from the cache unless a refresh is asked for. A found branch row updates the
		/// cache. A missing row or a non-persistent object returns MinValue without caching it, so
		/// macheSollIstAbgleich and rollbackBestandsSich, which always refresh, treat such a branch
		/// as not yet matched.
		/// </summary>
		public DateTime getAbgleichDatum(string strFil, bool bRefresh)
		{
			if (m_listAbgleichDat == null)
				m_listAbgleichDat = new SortedList();

			if (!bRefresh && m_listAbgleichDat[strFil] != null)
				return (DateTime) m_listAbgleichDat[strFil];

			DateTime date = DateTime.MinValue;
			if (Persistent && seekFiliale(strFil) == DBCode.__r4success)
			{
				date = m_WINVFIL.GetDatum("ABGLEICH");
				if (m_listAbgleichDat[strFil] != null)
					m_listAbgleichDat[strFil] = date;
				else
					m_listAbgleichDat.Add(strFil, date);
			}

			return date;
		}

		public DateTime getStornoDatum(string strFil)
		{
			// Any TALDEVIKException from the seek or the read is swallowed, so a missing row and a
			// failing read both give default(DateTime).
			try
			{
				if (seekFiliale(strFil) == DBCode.__r4success)
					return m_WINVFIL.GetDatum("STORNO");
			}
			catch (TALDEVIKException) { }

			return new DateTime();
		}

		/*
		 * Liefert Aufnahmen (filialweise)
		 */
		public SortedList getAufnahmen(string strIArtNr)
		{
			// Collects the counted sizes of one article for every branch of this run, keyed by the
			// FILIALE string. Each value is an int array of MaxGroesse entries starting at BGR1,
			// so a row with BGR1=2 and BGR3=1 gives {2,0,1,...}. The WINVAUFN index is walked from
			// the id-plus-article prefix until the id or article changes.
			SortedList listRet = new SortedList();
			if (m_WINVAUFN == null)
				m_WINVAUFN = new DBDatei("WINVAUFN");
			if (!m_WINVAUFN.isValid())
				m_WINVAUFN.OpenDatei("WINVAUFN");
			if (m_WINVAUFN.isValid())
			{
				m_WINVAUFN.select("WINVAUFN");
				int maxGroesse = AI_Einstellungen.MaxGroesse;
				int id = getId();
				string strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";
				m_WINVAUFN.HISSeek(string.Format(strFormat, id) + strIArtNr);
				while (!m_WINVAUFN.eof())
				{
					if (m_WINVAUFN.GetInt("ID") != id || m_WINVAUFN.GetStr("IARTNR") != strIArtNr)
						break;

					int[] iBest = new int[maxGroesse];
					for (int j = 1; j <= maxGroesse; j++)
						iBest[j-1] = m_WINVAUFN.GetInt(string.Format("BGR{0}", j));
					// Add throws ArgumentException if two rows of the article carry the same
					// branch string.
					listRet.Add(m_WINVAUFN.GetStr("FILIALE"), iBest);

					m_WINVAUFN.HISSkip();
				}
			}
			return listRet;
		}

		/*
		 * Liefert Sollbestand (filialweise)
		 */
		public SortedList getBestand(string strIArtNr)
		{
			// Same collection as getAufnahmen, but from the saved target rows in WINVSICH.
			SortedList listRet = new SortedList();
			if (m_WINVSICH == null)
				m_WINVSICH = new DBDatei("WINVSICH");
			if (!m_WINVSICH.isValid())
				m_WINVSICH.OpenDatei("WINVSICH");
			if (m_WINVSICH.isValid())
			{
				m_WINVSICH.select("WINVSICH");
				int maxGroesse = AI_Einstellungen.MaxGroesse;
				int id = getId();
				string strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";
				m_WINVSICH.HISSeek(string.Format(strFormat, id) + strIArtNr);
				while (!m_WINVSICH.eof())
				{
					if (m_WINVSICH.GetInt("ID") != id || m_WINVSICH.GetStr("IARTNR") != strIArtNr)
						break;

					int[] iBest = new int[maxGroesse];
					for (int j = 1; j <= maxGroesse; j++)
						iBest[j-1] = m_WINVSICH.GetInt(string.Format("BGR{0}", j));
					listRet.Add(m_WINVSICH.GetStr("FILIALE"), iBest);

					m_WINVSICH.HISSkip();
				}
			}
			return listRet;
		}
		#endregion // get...

		#region set...

		public bool setName(string strName)
		{
			return setName(strName, true);
		}

		/// <summary>
		/// With bWrite false, only the cache changes. With bWrite true, the header is sought,
		/// locked and written, and the cache follows only after a successful Put. m_bLocked is
		/// cleared first and set only when the lock fails, so callers can tell a lock conflict from
		/// other failures. The other set methods follow the same pattern.
		/// </summary>
		public bool setName(string strName, bool bWrite)
		{
			m_bLocked = false;
			bool bRet = true;
			if (!bWrite)
				m_strName = string.Copy(strName);
			else
			{
				if (seekIt(false) != DBCode.__r4success)
					bRet = false;
				else if (!m_WINVENT.HISLock())
				{
					m_bLocked = true;
					bRet = false;
				}
				else
				{
					if (m_WINVENT.Put("NAME", strName) == DBCode.__r4success)
						m_strName = string.Copy(strName);
					else bRet = false;
					m_WINVENT.unlock();
				}
			}
			return bRet;
		}

		public bool setText(string strText)
		{
			return setText(strText, true);
		}

		public bool setText(string strText, bool bWrite)
		{
			m_bLocked = false;
			bool bRet = true;
			if (!bWrite)
				m_strText = string.Copy(strText);
			else
			{
				if (seekIt(false) != DBCode.__r4success)
					bRet = false;
				else if (!m_WINVENT.HISLock())
				{
					m_bLocked = true;
					bRet = false;
				}
				else
				{
					if (m_WINVENT.Put("TEXT", strText) == DBCode.__r4success)
						m_strText = string.Copy(strText);
					else bRet = false;
					m_WINVENT.unlock();
				}
			}
			return bRet;
		}
		
		public bool setStichtag(DateTime dtStichtag)
		{
			return setStichtag(dtStichtag, true);
		}

		public bool setStichtag(DateTime dtStichtag, bool bWrite)
		{
			m_bLocked = false;
			bool bRet = true;
			if (!bWrite)
				m_dtStichtag = dtStichtag;
			else
			{
				if (seekIt(false) != DBCode.__r4success)
					bRet = false;
				else if (!m_WINVENT.HISLock())
				{
					m_bLocked = true;
					bRet = false;
				}
				else
				{
					if (m_WINVENT.PutDatum("STICHTAG", dtStichtag) == DBCode.__r4success)
						m_dtStichtag = dtStichtag;
					else bRet = false;
					m_WINVENT.unlock();
				}
			}
			return bRet;
		}

		protected bool setAbgleichDatum(string strFil, DateTime dtDatum)
		{
			return setAbgleichDatum(strFil, dtDatum, true);
		}

		/// <summary>
		/// Same pattern on the branch row's ABGLEICH field. The cache entry is created or
		/// overwritten through the indexer, so no duplicate key can arise.
		/// </summary>
		protected bool setAbgleichDatum(string strFil, DateTime dtDatum, bool bWrite)
		{
			m_bLocked = false;
			bool bRet = true;
			if (m_listAbgleichDat == null)
				m_listAbgleichDat = new SortedList();

			if (!bWrite)
				m_listAbgleichDat[strFil] = dtDatum;
			else
			{
				if (seekFiliale(strFil) != DBCode.__r4success)
					bRet = false;
				else if (!m_WINVFIL.HISLock())
				{
					m_bLocked = true;
					bRet = false;
				}
				else
				{
					if (m_WINVFIL.PutDatum("ABGLEICH", dtDatum) == DBCode.__r4success)
						m_listAbgleichDat[strFil] = dtDatum;
					else bRet = false;
					m_WINVFIL.unlock();
				}
			}

			return bRet;
		}

		/// <summary>
		/// Writes STORNO under the branch row's lock. An exception from PutDatum is caught, so the
		/// result only reports whether the row was found and locked.
		/// </summary>
		protected bool setStornoDatum(string strFil, DateTime dtDatum)
		{
			m_bLocked = false;
			if (seekFiliale(strFil) != DBCode.__r4success)
				return false;
			else if (!m_WINVFIL.HISLock())
			{
				m_bLocked = true;
				return false;
			}
			else
			{
				try
				{
					m_WINVFIL.PutDatum("STORNO", dtDatum);
				}
				catch (Exception) { }

				m_WINVFIL.unlock();
				return true;
			}
		}

		public bool setDiffDruckDat(string strFil, DateTime dtDatum)
		{
			return setDiffDruckDat(strFil, dtDatum, true);
		}

		/// <summary>
		/// Same pattern for the branch row's DIFFDRUCK date.
		/// </summary>
		public bool setDiffDruckDat(string strFil, DateTime dtDatum, bool bWrite)
		{
			m_bLocked = false;
			bool bRet = true;
			if (m_listDiffDruckDat == null)
				m_listDiffDruckDat = new SortedList();

			if (!bWrite)
				m_listDiffDruckDat[strFil] = dtDatum;
			else
			{
				if (seekFiliale(strFil) != DBCode.__r4success)
					bRet = false;
				else if (!m_WINVFIL.HISLock())
				{
					m_bLocked = true;
					bRet = false;
				}
				else
				{
					if (m_WINVFIL.PutDatum("DIFFDRUCK", dtDatum) == DBCode.__r4success)
						m_listDiffDruckDat[strFil] = dtDatum;
					else bRet = false;
					m_WINVFIL.unlock();
				}
			}

			return bRet;
		}

		public bool setFilterId(int iFilterId)
		{
			return setFilterId(iFilterId, true);
		}

		/// <summary>
		/// Writes the filter id zero-padded to the FILTERID width: with width 5, id 12 becomes
		/// "00012".
		/// </summary>
		public bool setFilterId(int iFilterId, bool bWrite)
		{
			m_bLocked = false;
			bool bRet = true;
			if (!bWrite)
				m_iFilterId = iFilterId;
			else
			{
				if (seekIt(false) != DBCode.__r4success)
					bRet = false;
				else if (!m_WINVENT.HISLock())
				{
					m_bLocked = true;
					bRet = false;
				}
				else
				{
					string strFormat = "{0:D0" + m_WINVENT.GetFeldLen("FILTERID") + "}";
					if (m_WINVENT.Put("FILTERID", string.Format(strFormat, iFilterId)) == DBCode.__r4success)
						m_iFilterId = iFilterId;
					else bRet = false;
					m_WINVENT.unlock();
				}
			}
			return bRet;
		}

		
		public bool setLastUser(int iLastUser)
		{
			return setLastUser(iLastUser, true);
		}

		/// <summary>
		/// Negative ids are refused before anything else, so the -1 marker from reset is never
		/// stored.
		/// </summary>
		public bool setLastUser(int iLastUser, bool bWrite)
		{
			m_bLocked = false;
			if (iLastUser < 0)
				return false;
			bool bRet = true;
			if (!bWrite)
				m_iLastUser = iLastUser;
			else
			{
				if (seekIt(false) != DBCode.__r4success)
					bRet = false;
				else if (!m_WINVENT.HISLock())
				{
					m_bLocked = true;
					bRet = false;
				}
				else
				{
					string strFormat = "{0:D0" + m_WINVENT.GetFeldLen("LASTUSER") + "}";
					if (m_WINVENT.Put("LASTUSER", string.Format(strFormat, iLastUser)) == DBCode.__r4success)
						m_iLastUser = iLastUser;
					else bRet = false;
					m_WINVENT.unlock();
				}
			}
			return bRet;
		}

		public bool setLastUser()
		{
			return setLastUser(true);
		}

		/// <summary>
		/// Uses the id of the user currently logged in through USR_HisMandant.
		/// </summary>
		public bool setLastUser(bool bWrite)
		{
			return setLastUser(((USR_User) USR_HisMandant.Exemplar()).GetId(), bWrite);
		}

		#endregion // set...

		#region Zohlenschreiberei

		/*
		 * Ersetzt den Aufnahmebestand
		 * Dabei wird als Zählcode UEBERGEHOMMEN  gesetzt
		 */
		public bool setAufnahmen(string strIArtNr, SortedList listAufnahmen)
		{
			// Same as the three-argument overload, without setting MANUELL.
			return setAufnahmen(strIArtNr, listAufnahmen, false);
		}

		/*
		 * Ersetzt den Aufnahmebestand
		 * Dabei wird als Zählcode UEBERGEHOMMEN  gesetzt
		 */
		public bool setAufnahmen(string strIArtNr, SortedList listAufnahmen, bool bManuell)
		{
			// The first loop deletes each existing WINVAUFN row for this run and article and
			// subtracts its size total from that branch's ANZIST. The second loop writes one row
			// per list entry, keyed by branch, and adds the new total. For a branch that held 2
			// and 1 and now receives {4,0}, ANZIST drops by 3 and then rises by 4. A null array
			// leaves that branch without a row.
			bool bRet = true;

			try
			{
				if (m_WINVAUFN == null)
					m_WINVAUFN = new DBDatei("WINVAUFN");
				if (!m_WINVAUFN.isValid())
					m_WINVAUFN.OpenDatei("WINVAUFN");
				if (m_WINVAUFN.isValid())
				{
					m_WINVAUFN.select("WINVAUFN");
					m_WINVAUFN.SetAutoAZ(false);
					int id = getId();
					int anzGr = AI_Einstellungen.MaxGroesse;

					string strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";

					// The WINVAUFN index is keyed by run id and article, so the walk stops at the
					// first row of another run or article.
					m_WINVAUFN.HISSeek(string.Format(strFormat, id) + strIArtNr);
					while (!m_WINVAUFN.eof())
					{
						if (m_WINVAUFN.GetInt("ID") != id || m_WINVAUFN.GetStr("IARTNR") != strIArtNr)
							break;
						// The next record number is taken before stepping back to delete, so the
						// walk can resume there once the current row is gone. 0 means the skip
						// failed and ends the walk.
						int iRec = m_WINVAUFN.recNo();
						int iRecNext = 0;

						if (m_WINVAUFN.HISSkip() == DBCode.__r4success)
							iRecNext = m_WINVAUFN.recNo();

						m_WINVAUFN.go(iRec);
						// A row that cannot be locked is neither deleted nor subtracted, and stays
						// in place.
						if (m_WINVAUFN.HISLock())
						{
							// Differenz Filial-Gesamtbestand alte Aufnahme <-> 0
							int iDiff = 0;
							for (int j = 1; j <= anzGr; j++)
								iDiff += m_WINVAUFN.GetInt(string.Format("BGR{0}", j));
							// aktualisiere Wert im Datenfiled FILIA.PPC
							if (iDiff != 0 && seekFiliale(m_WINVAUFN.GetStr("FILIALE")) == DBCode.__r4success)
							{
								if (m_WINVFIL.HISLock())
								{
									m_WINVFIL.Put("ANZIST", m_WINVFIL.GetInt("ANZIST") - iDiff);
									m_WINVFIL.unlock();
								}
							}

							m_WINVAUFN.LoeschSatz();
							m_WINVAUFN.unlock();
						}
						if (iRecNext <= 0)
							break;
						m_WINVAUFN.go(iRecNext);
					}

					for (int i = 0; i < listAufnahmen.Count; i++)
					{
						int j;
						int[] iAufNeu = (int[]) listAufnahmen.GetByIndex(i);
						if (iAufNeu != null)
						{
							bool bSatzExists = true;
							// A full-key seek normally fails here because the first loop deleted
							// the rows. A new row gets its key fields and is unlocked, then locked
							// again for the size write below.
							if (m_WINVAUFN.HISHartSeek(string.Format(strFormat, id) + strIArtNr + listAufnahmen.GetKey(i)) != DBCode.__r4success)
							{
								if (m_WINVAUFN.NeuAppend() != DBCode.__r4success)
									bSatzExists = false;

								else
								{
									m_WINVAUFN.Put("ID", string.Format(strFormat, id));
									m_WINVAUFN.Put("IARTNR", strIArtNr);
									m_WINVAUFN.Put("FILIALE", (string) listAufnahmen.GetKey(i));
									m_WINVAUFN.unlock();
								}
							}

							// A failed append or lock sets the result to false, but the loop goes
							// on with the remaining branches.
							if (!bSatzExists)
								bRet = false;
							else if (!m_WINVAUFN.HISLock())
								bRet = false;
							else
							{
								// Aufnahmebestand belegen 
								int iDiff = 0;
								// Writes at most MaxGroesse sizes. A longer array is cut off, and
								// a shorter one leaves the remaining size fields as they are.
								for (j = 0; j < iAufNeu.Length && j < anzGr; j++)
								{
									m_WINVAUFN.PutGr(string.Format("BGR{0}", (j + 1)), iAufNeu[j]);
									iDiff += iAufNeu[j];
								}
								// MANUELL is set to 1 only when asked for; nothing here clears it.
								if (bManuell)
									m_WINVAUFN.Put("MANUELL", 1);

								m_WINVAUFN.SchreibeAZ();
								m_WINVAUFN.unlock();

								// aktualisiere Wert im Datenfiled FILIA.PPC
								if (iDiff != 0 && seekFiliale(m_WINVAUFN.GetStr("FILIALE")) == DBCode.__r4success)
								{
									if (m_WINVFIL.HISLock())
									{
										m_WINVFIL.Put("ANZIST", m_WINVFIL.GetInt("ANZIST") + iDiff);
										m_WINVFIL.unlock();
									}
								}
							}
						}
					}
				}
			}
			finally
			{
				if (m_WINVAUFN != null)
				{
					// Unlocks any row still held if an exception left one, and calls
					// SetAutoAZ(true) rather than restoring the earlier setting.
					if (m_WINVAUFN.isValid())
						m_WINVAUFN.unlock();
					m_WINVAUFN.SetAutoAZ(true);
				}
			}

			return bRet;

		}

		/*
		 * Ersetzt den Sollbestand
		 * bei manuellen Korrekturen muss bManuell gesetzt werden.
		 */
		public bool setSollbestand(string strIArtNr, SortedList listAufnahmen, bool bManuell)
		{
			// Same two-loop replacement as setAufnahmen, on WINVSICH and the ANZSOLL total. Here
			// the previous AutoAZ setting is restored in the finally block.
			bool bRet = true;
			bool bAutoAZ = true;
			try
			{
				if (m_WINVSICH == null)
					m_WINVSICH = new DBDatei("WINVSICH");
				if (!m_WINVSICH.isValid())
					m_WINVSICH.OpenDatei("WINVSICH");
				if (m_WINVSICH.isValid())
				{
					m_WINVSICH.select("WINVSICH");
					bAutoAZ= m_WINVSICH.SetAutoAZ(false);
					int id = getId();
					int anzGr = AI_Einstellungen.MaxGroesse;
					string strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";
					m_WINVSICH.HISSeek(string.Format(strFormat, id) + strIArtNr);
					while (!m_WINVSICH.eof())
					{
						if (m_WINVSICH.GetInt("ID") != id || m_WINVSICH.GetStr("IARTNR") != strIArtNr)
							break;
						int iRec = m_WINVSICH.recNo();
						int iRecNext = 0;

						if (m_WINVSICH.HISSkip() == DBCode.__r4success)
							iRecNext = m_WINVSICH.recNo();

						m_WINVSICH.go(iRec);
						if (m_WINVSICH.HISLock())
						{
							// Differenz Filial-Gesamtbestand alter Sollbestand <-> 0
							int iDiff = 0;
							for (int j = 1; j <= anzGr; j++)
								iDiff += m_WINVSICH.GetInt(string.Format("BGR{0}", j));
							// aktualisiere Wert im Datenfiled FILIA.PPC
							if (iDiff != 0 && seekFiliale(m_WINVSICH.GetStr("FILIALE")) == DBCode.__r4success)
							{
								if (m_WINVFIL.HISLock())
								{
									m_WINVFIL.Put("ANZSOLL", m_WINVFIL.GetInt("ANZSOLL") - iDiff);
									m_WINVFIL.unlock();
								}
							}

							m_WINVSICH.LoeschSatz();
							m_WINVSICH.unlock();
						}
						if (iRecNext <= 0)
							break;
						m_WINVSICH.go(iRecNext);
					}

					for (int i = 0; i < listAufnahmen.Count; i++)
					{
						int j;
						bool bSatzExists;
						// A null entry skips that branch, so after the first loop it has no target
						// row.
						int[] iSollNeu = (int[]) listAufnahmen.GetByIndex(i);
						if (iSollNeu != null)
						{
							bSatzExists = true;
							if (m_WINVSICH.HISHartSeek(string.Format(strFormat, id) + strIArtNr + listAufnahmen.GetKey(i)) != DBCode.__r4success)
							{
								if (m_WINVSICH.NeuAppend() != DBCode.__r4success)
									bSatzExists = false;
								else
								{
									m_WINVSICH.Put("ID", string.Format(strFormat, id));
									m_WINVSICH.Put("IARTNR", strIArtNr);
									m_WINVSICH.Put("FILIALE", (string) listAufnahmen.GetKey(i));
									m_WINVSICH.unlock();
								}
							}
							if (!bSatzExists)
								bRet = false;
							else if (!m_WINVSICH.HISLock())
								bRet = false;
							else
							{
								// Aufnahmebestand belegen 
								int iDiff = 0;
								for (j = 0; j < iSollNeu.Length && j < anzGr; j++)
								{
									m_WINVSICH.PutGr(string.Format("BGR{0}", (j + 1)), iSollNeu[j]);
									iDiff += iSollNeu[j];
								}
								if (bManuell)
									m_WINVSICH.Put("MANUELL", 1);

								m_WINVSICH.SchreibeAZ();
								m_WINVSICH.unlock();

								// aktualisiere Wert im Datenfiled FILIA.PPC
								if (iDiff != 0 && seekFiliale(m_WINVSICH.GetStr("FILIALE")) == DBCode.__r4success)
								{
									if (m_WINVFIL.HISLock())
									{
										m_WINVFIL.Put("ANZSOLL", m_WINVFIL.GetInt("ANZSOLL") + iDiff);
										m_WINVFIL.unlock();
									}
								}
							}
						}
					}
				}
			}
			finally
			{
				if (m_WINVSICH != null)
				{
					if (m_WINVSICH.isValid())
						m_WINVSICH.unlock();
					m_WINVSICH.SetAutoAZ(bAutoAZ);
				}
			}
			return bRet;
		}
		#endregion // Zohlenschreiberei

		#region Functions

		/*
		 * Löscht alle Spaltenbestände in INVEUFN
		 */
		public bool loescheIstBestand(bool bMitAufnahmenLoeschen)
		{
			// Clears all counted rows of the run, then sets ANZIST to 0 on each branch row. The
			// do-while works because a successful seek already stands on the first row of this
			// run.
			if (!loescheInventurbestand("", bMitAufnahmenLoeschen))
				return false;

			// Felder Anzahl Ist bzw. Anzahl Soll in Datei WINVFIL neu setzen
			if (m_WINVFIL == null)
				m_WINVFIL = new DBDatei("WINVFIL");
			if (!m_WINVFIL.isValid() && (m_WINVFIL.OpenDatei("WINVFIL") != DBCode.__r4success))
				return false;

			m_WINVFIL.select("WINVFIL");
			int id = getId();
			string strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("ID") + "}";
							
			if (m_WINVFIL.HISSeek(string.Format(strFormat, id)) == DBCode.__r4success)
			{
				do
				{
					if (m_WINVFIL.HISLock())
					{
						m_WINVFIL.Put("ANZIST", 0);
						m_WINVFIL.unlock();
					}
					m_WINVFIL.HISSkip();
				} while (!m_WINVFIL.eof() && (id == m_WINVFIL.GetInt("ID")));
			}

			return true;
		}

		/*
		 * Löscht alle Spaltenbestände in INVEUFN aus einer Filiale
		 */
		public bool loescheIstBestand(string strFil, bool bMitAufnahmenLoeschen)
		{
			// The empty string means all branches in loescheInventurbestand, so it is refused here
			// to keep a one-branch call from clearing everything.
			if (strFil == string.Empty)
				return false;
			if (!loescheInventurbestand(strFil, bMitAufnahmenLoeschen))
				return false;

			// Felder Anzahl Ist bzw. Anzahl Soll in Datei WINVFIL neu setzen
			if (seekFiliale(strFil) == DBCode.__r4success)
			{
				if (m_WINVFIL.HISLock())
				{
					m_WINVFIL.Put("ANZIST", 0);
					m_WINVFIL.unlock();
				}
			}

			return true;
		}

		protected bool loescheInventurbestand(string strFil, bool bMitAufnahmenLoeschen)
		{
			// Deletes the counted rows of one branch, or of all branches when strFil is empty,
			// then treats the run's rows in PPCINV the same way. getId(true) rereads the key from
			// the header, so a run whose header is gone is refused.
			int id = getId(true);
			if (id <= 0)
				return false;

			if (m_WINVAUFN == null)
				m_WINVAUFN = new DBDatei("WINVAUFN");
			if (!m_WINVAUFN.isValid())
				return false;
			m_WINVAUFN.select("WINVAUFL");
			string strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";
			int ret;
			if (strFil == string.Empty)
				ret = m_WINVAUFN.HISSeek(string.Format(strFormat, id));
			else
				ret = m_WINVAUFN.HISSeek(string.Format(strFormat, id) + strFil);
			if (ret == DBCode.__r4success)
			{
				int iRec = 0;
				// An empty branch matches every row of the run; otherwise the walk stops at the
				// first row of another branch.
				while (!m_WINVAUFN.eof() && (id == m_WINVAUFN.GetInt("ID")) && (strFil == string.Empty || strFil == m_WINVAUFN.GetStr("FILIALE")))
				{
					// Steps forward to remember the next record number, steps back to the current
					// row and deletes it if it can be locked, then jumps to the remembered record.
					// 0 ends the walk.
					if (m_WINVAUFN.HISSkip() == DBCode.__r4success)
						iRec = m_WINVAUFN.recNo();
					else
						iRec = 0;
					m_WINVAUFN.HISSkip(-1);

					if (m_WINVAUFN.HISLock())
					{
						m_WINVAUFN.LoeschSatz();
						m_WINVAUFN.unlock();
					}

					if (iRec <= 0)
						break;
					else
						m_WINVAUFN.go(iRec);
				}
			}
			//Barcodedatei 'PPCINV' leeren
			using (DBDatei bar = new DBDatei("PPCINV"))
			{
				if (bar.isValid())
				{
					bar.select("PPCINVID");
					strFormat = "{0:D0" + bar.GetFeldLen("ID") + "}";

					if (strFil == string.Empty)
						ret = bar.HISSeek(string.Format(strFormat, id));
					else
						ret = bar.HISSeek(string.Format(strFormat, id) + strFil);
					if (ret == DBCode.__r4success)
					{
						int iRec = 0;
						while (!bar.eof() && (id == bar.GetInt("ID")) && (strFil == string.Empty || strFil == bar.GetStr("FILIALE")))
						{
							if (bar.HISSkip() == DBCode.__r4success)
								iRec = bar.recNo();
							else
								iRec = 0;
							bar.HISSkip(-1);

							if (bar.HISLock())
							{
								// With bMitAufnahmenLoeschen, a row whose BUCHDAT is set is
								// deleted. Every other row is kept but gets PutDatum("BUCHDAT",
								// true) and an empty ID, which detaches it from the run.
								if (bMitAufnahmenLoeschen && bar.GetDatum("BUCHDAT") != DateTime.MinValue)
									bar.LoeschSatz();
								else
								{
									bar.PutDatum("BUCHDAT", true);
									bar.Put("ID", "");
								}
								bar.unlock();
							}

							if (iRec <= 0)
								break;
							else
								bar.go(iRec);
						}
					}
					bar.close();
				}
			}
			return true; 
		}

		/// <summary>
		/// For each listed branch, clears the counted rows and ANZIST through loescheIstBestand. It
		/// then copies each saved target row with at least one positive size into a new counted row
		/// with MANUELL set, adding its total to ANZIST. Returns the number of rows created over
		/// all branches, or -1 if a table is not open, a clear fails or an append fails; rows
		/// already written then stay.
		/// </summary>
		public int erzeugeIstBestand(string[] vStrFilialen, HISForm.Tools.AI_WaitForm wait)
		{
			try
			{
				if (m_WINVSICH == null)
					m_WINVSICH = new DBDatei("WINVSICH");
				if (m_WINVAUFN == null)
					m_WINVAUFN = new DBDatei("WINVAUFN");
				if (!m_WINVSICH.isValid() || !m_WINVAUFN.isValid())
					return -1;

				m_WINVSICH.select("WINVSFIL");
				m_WINVAUFN.select("WINVAUFN");
				m_WINVAUFN.SetAutoAZ(false);

				int iRec = 0;
				int maxGroesse = AI_Einstellungen.MaxGroesse;
				int id = getId();

				string strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";
				string strFormatA = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";

				foreach (string strFil in vStrFilialen)
				{
					// alten Istbestand zur Filiale löschen
					if (!loescheIstBestand(strFil, false))
						return -1;
					m_WINVSICH.HISSeek(string.Format(strFormat, id) + strFil);
					while (!m_WINVSICH.eof())
					{
						if (m_WINVSICH.GetInt("ID") != id || m_WINVSICH.GetStr("FILIALE") != strFil)
							break;
						bool bSatzExists = false;
						int[] iBest = new int[maxGroesse];
						for (int j = 1; j <= maxGroesse; j++)
						{
							iBest[j-1] = m_WINVSICH.GetInt(string.Format("BGR{0}", j));
							// Only positive sizes count: a target row {0,-1,0} makes no counted
							// row, and {2,-1} makes one with BGR1=2 and adds 2 to ANZIST.
							if (iBest[j-1] > 0)
								bSatzExists = true;
						}

						if (bSatzExists)
						{
							iRec++;
							if (m_WINVAUFN.NeuAppend() != DBCode.__r4success)
								return -1;
							m_WINVAUFN.Put("ID", string.Format(strFormatA, id));
							m_WINVAUFN.Put("IARTNR", m_WINVSICH.GetStr("IARTNR"));
							m_WINVAUFN.Put("FILIALE", strFil);
							int iDiff = 0;
							for (int j = 0; j < maxGroesse; j++)
							{
								if (iBest[j] > 0)
								{
									m_WINVAUFN.PutGr(string.Format("BGR{0}", (j + 1)), iBest[j]);
									iDiff += iBest[j];
								}
							}
							m_WINVAUFN.Put("MANUELL", 1);
							m_WINVAUFN.SchreibeAZ();
							m_WINVAUFN.unlock();

							// aktualisiere Wert im Datenfiled FILIA.PPC
							if (iDiff != 0 && seekFiliale(strFil) == DBCode.__r4success)
							{
								if (m_WINVFIL.HISLock())
								{
									m_WINVFIL.Put("ANZIST", m_WINVFIL.GetInt("ANZIST") + iDiff);
									m_WINVFIL.unlock();
								}
							}
						}
						m_WINVSICH.HISSkip();
					}
				}
				return iRec;
			}
			finally
			{
				// Turns AutoAZ on again, also on the -1 returns.
				m_WINVAUFN.SetAutoAZ(true);
			}
		}

		/*
		 * Addiert alle Anforderungen einer Filiale
		 * zum Gesamtbestand (sollbestand) hinzu
		 * 
		 * Ein Aufruf ist nur sinnvoll, wenn der Filial-Istbestand gelöscht wurde!
		 */
		public int addiereAnforderungen(string strFiliale, DateTime dtStartDatum)
		{
			// Returns -1 unless m_Einstellungen.getWindowsUml() is true. Otherwise it reads
			// request heads from this branch whose status is open or partly done and whose article
			// passes the run's filter. For each, it sums MENGE_SOLL of the positions whose
			// ERLEDIGT text is shorter than 8 characters, and adds the sums per size to the
			// branch's counted row and to ANZIST. Returns the number of heads that added
			// something.
			if (!m_Einstellungen.getWindowsUml())
				return -1;


			if (m_WV_KOPF == null)
				m_WV_KOPF = new DBDatei("WV_KOPF");
			if (m_WV_POS == null)
				m_WV_POS = new DBDatei("WV_POS");
			if (m_WINVAUFN == null)
				m_WINVAUFN = new DBDatei("WINVAUFN");
			if (!m_WV_KOPF.isValid() || !m_WV_POS.isValid() || !m_WINVAUFN.isValid())
				return -1;

			int ret = 0;

			m_WV_KOPF.select("WV_EDAT");
			m_WV_POS.select("WV_POS");
			m_WINVAUFN.select("WINVAUFN");

			// Restored in the inner finally block.
			bool bSaveAZ = m_WINVAUFN.SetAutoAZ(false);
			using (AI_FilterXt filter = getFilter(true))
			{
				try
				{
					int anzGr = AI_Einstellungen.MaxGroesse;
					int iInvId = getId();
					string strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";
					// The per-size array is shared by all heads and cleared for each one.
					int[] iBest = new int[anzGr];

					// The seek key is the start date as a four-digit year, two-digit month and
					// two-digit day. The loop then reads every head from that position to the end
					// of the file, since no later date stops it.
					string strE = string.Format("{0:D04}{1:D02}{2:D02}", dtStartDatum.Year, dtStartDatum.Month, dtStartDatum.Day);
					m_WV_KOPF.HISSeek(strE);
					while (!m_WV_KOPF.eof())
					{
						if (m_WV_KOPF.GetStr("ART") == AI_Umlager.ArtAnforder && m_WV_KOPF.GetStr("VONFIL") == strFiliale)
						{
							string strStatus = m_WV_KOPF.GetStr("STATUS");
							if (strStatus == AI_Umlager.StatOffen || strStatus == AI_Umlager.StatTeilErl)
							{
								bool bInsert = false;
								int iSumme = 0;
								string strV = m_WV_KOPF.GetStr("IARTNR");
								string strG = m_WV_KOPF.GetStr("VERSCHI_NR");
								if (filter.filterArtikel(strV) && m_WV_POS.HISSeek(strV + strG) == DBCode.__r4success)
								{
									for (int i = 0; i < iBest.Length; i++)
										iBest[i] = 0;
									while (!m_WV_POS.eof() && (strV == m_WV_POS.GetStr("IARTNR") && strG == m_WV_POS.GetStr("VERSCHI_NR")))
									{
										if (m_WV_POS.GetDatum2("ERLEDIGT").Trim().Length < 8)
										{
											int iAnz = m_WV_POS.GetInt("MENGE_SOLL");
											if (iAnz > 0)
											{
												bInsert = true;
												iSumme += iAnz;
												// GROESSE is a 1-based size number, so size 3 adds
												// to slot 2. A value outside 1 to MaxGroesse throws
												// IndexOutOfRangeException.
												iBest[m_WV_POS.GetInt("GROESSE") - 1] += iAnz;
											}
										}
										m_WV_POS.HISSkip();
									}
									if (bInsert)
									{
										ret++;
										// An existing counted row gets the request quantities
										// added to each size; a missing one is created with
										// exactly these quantities.
										if (m_WINVAUFN.HISHartSeek(string.Format(strFormat, iInvId) + strV + strFiliale) != DBCode.__r4success)
										{
											if (m_WINVAUFN.NeuAppend() == DBCode.__r4success)
											{
												m_WINVAUFN.Put("ID", string.Format(strFormat, iInvId));
												m_WINVAUFN.Put("IARTNR", strV);
												m_WINVAUFN.Put("FILIALE", strFiliale);
												for (int i = 0; i < anzGr; i++)
													m_WINVAUFN.PutGr(string.Format("BGR{0}", (i + 1)), iBest[i]);
												m_WINVAUFN.Put("MANUELL", 1);
												m_WINVAUFN.SchreibeAZ();
												m_WINVAUFN.unlock();
											}
										}
										else
										{
											if (m_WINVAUFN.HISLock())
											{
												for (int i = 0; i < anzGr; i++)
													m_WINVAUFN.PutGr(string.Format("BGR{0}", (i + 1)),
														m_WINVAUFN.GetInt(string.Format("BGR{0}", (i + 1))) + iBest[i]);
												m_WINVAUFN.Put("MANUELL", 1);
												m_WINVAUFN.SchreibeAZ();
												m_WINVAUFN.unlock();
											}
										}
										// ANZIST grows by the head's total whether the row was new
										// or added to.
										if (iSumme != 0 && seekFiliale(strFiliale) == DBCode.__r4success)
										{
											if (m_WINVFIL.HISLock())
											{
												m_WINVFIL.Put("ANZIST", m_WINVFIL.GetInt("ANZIST") + iSumme);
												m_WINVFIL.unlock();
											}
										}
									}
								}
							}
						}
						m_WV_KOPF.HISSkip();
					}
					return ret;
				}
				finally
				{
					m_WINVAUFN.SetAutoAZ(bSaveAZ);
				}
			}
		}

		/*
		 * Vergleicht die Sollbestände (Aufnahmen) des Inventurbestandes mit dem Filialbestand.
		 *  - die Werte für den künftigen Ist- und Sollbestand neu berechnen
		 *  - die vergleichbaren Mengen ausbuchen
		 *  - die 0-Bestände buchen
		 *  - den imaginären Filialbestand wieder zurücksetzen
		 */
		public int macheSollIstAbgleich(string[] vStrFilialen, HISForm.Tools.AI_WaitForm wait)
		{
			// Returns the number of branches matched in this call, -3 when cancelled before a
			// branch, or -2 on a TALDEVIKException. Branches booked before the stop stay booked.
			int cntArt = 0;

			try
			{
				if (m_WINVSICH == null)
					m_WINVSICH = new DBDatei("WINVSICH");
				if (!m_WINVSICH.isValid())
					m_WINVSICH.OpenDatei("WINVSICH");
				if (m_WINVAUFN == null)
					m_WINVAUFN = new DBDatei("WINVAUFN");
				if (!m_WINVAUFN.isValid())
					m_WINVAUFN.OpenDatei("WINVAUFN");
				if (m_WINVBUCH == null)
					m_WINVBUCH = new DBDatei("WINVBUCH");
				if (!m_WINVBUCH.isValid())
					m_WINVBUCH.OpenDatei("WINVBUCH");
					
				m_WINVSICH.select("WINVSFIL");
				m_WINVAUFN.select("WINVAUFL");
				m_WINVBUCH.select("WINVBUCH");

				using (AI_Artikel artikel = new AI_Artikel())
				{

					int anzGr = AI_Einstellungen.MaxGroesse;

					int id;
					string strFil, strIArtNr, strTimeStamp;
					DateTime dtDat = DateTime.Today;

					if (wait != null)
					{
						// The bar advances once per listed branch, including skipped ones.
						wait.Maximum = vStrFilialen.Length;
						wait.Minimum = 0;
						wait.Value = 0;
						wait.Step = 1;
						wait.NachfrageAbbrechen = true;
					}

					string progFil = DBCode.DBGetText(881);
					foreach (string aFil in vStrFilialen)
					{
						if (wait != null && wait.Cancelled)
						{
							cntArt = -3;
							break;
						}
						// Branches with an ABGLEICH date are skipped, so a second call books
						// nothing twice.
						if (getAbgleichDatum(aFil, true) != DateTime.MinValue)
						{
							// Abgleich der Filiale bereits durchgeführt
							if (wait != null)
								wait.stepIt();
							continue;
						}

						if (wait != null)
							wait.MeldText = string.Format(progFil, aFil);

						++cntArt;
						id = getId();
						strFil = aFil;
						string strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";
						m_WINVAUFN.HISSeek(string.Format(strFormat, id) + strFil);
						while (!m_WINVAUFN.eof())
						{
							if (wait != null)
							{
								// DoEvents keeps the wait form responsive. A cancel seen here only
								// changes the message; the loop stops before the next branch.
								Application.DoEvents();
								if (wait.Cancelled)
									wait.MeldText = DBCode.DBGetText(100050); // Artikelabgleich wird abgebrochen
							}
							if (m_WINVAUFN.GetInt("ID") != id || m_WINVAUFN.GetStr("FILIALE") != strFil)
								break;
							// Switches the format to the WINVSICH id width for the full-key lookup
							// below; the outer seek used the WINVAUFN width.
							strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";
							strIArtNr = m_WINVAUFN.GetStr("IARTNR");
							// Buchung an Sollbestand wird nur manuell erzeugt!
							strTimeStamp = getTimestamp(strFil, strIArtNr, m_WINVBUCH);
							if (strTimeStamp != null)
							{
								bool bBestandAendern = false;
								int[] iBestAenderung = new int[anzGr];
								// With a saved row, the change per size is the count clamped at 0
								// minus the saved target: count {3,-1} against target {2,1} gives
								// {1,-1}.
								if (m_WINVSICH.HISHartSeek(string.Format(strFormat, id) + strFil + strIArtNr) == DBCode.__r4success)
								{
									int iSaldoBest = 0;
									for (int j = 1; j <= anzGr; j++)
									{
										iSaldoBest = m_WINVAUFN.GetInt(string.Format("BGR{0}", j));
										if (iSaldoBest < 0)
											iSaldoBest = 0;
										iBestAenderung[j - 1] = iSaldoBest - m_WINVSICH.GetInt(string.Format("BGR{0}", j));
										if (iBestAenderung[j - 1] != 0)
											bBestandAendern = true;
									}
								}
								else
								{
									// Without a saved row, the whole count, clamped at 0, is the
									// change.
									for (int j = 1; j <= anzGr; j++)
									{
										iBestAenderung[j - 1] = m_WINVAUFN.GetInt(string.Format("BGR{0}", j));
										if (iBestAenderung[j - 1] < 0)
											iBestAenderung[j - 1] = 0;
										if (iBestAenderung[j - 1] != 0)
											bBestandAendern = true;
									}
								}
								// Sollbestand- nicht Aufnahmebestand holen
								// (da hier evtl. Anzahl > 0 stehen kann)
								if (artikel.loadWithIArtNr(strIArtNr))
								{
									// New stock is the current article stock plus the change,
									// clamped at 0 unless MinusBestand is set: current {5,0} with
									// change {1,-1} gives {6,-1}, stored as {6,0}.
									int[] iBest = artikel.getBestAll(strFil);
									bool bGesetzt = false;

									if (bBestandAendern)
									{
										int[] iNeuBest = new int[anzGr];
										for (int i = 0; i < anzGr; i++)
										{
											iNeuBest[i] = iBest[i] + iBestAenderung[i];
											if (!AI_Einstellungen.MinusBestand)
												// Bei negativen Beständen den Wert auf 0 setzen
												// sonst sind die Werte innerhalb der Bestandsdatei 
												// inkorrekt und die Aufnahmedatei ist original
												if (iNeuBest[i] < 0)
													iNeuBest[i] = 0;
										}
										// Sollbestand der Filiale wird aktualisiert
										bGesetzt = artikel.setBestand(strFil, iNeuBest);
									}

									// The pair is written when nothing had to change or the stock
									// was set. Type "0" holds the stock before and type "1" the
									// change; rollbackSollIstAbgleich reads them back in that
									// order.
									if (!bBestandAendern || bGesetzt)
									{
										schreibeWInvBuch("0", strFil, strIArtNr, strTimeStamp, iBest, m_WINVBUCH);
										schreibeWInvBuch("1", strFil, strIArtNr, strTimeStamp, iBestAenderung, m_WINVBUCH);
									}
								}
							}
							m_WINVAUFN.HISSkip();
						}

						// Bestände ohne Aufnahmebestand "buchen"
						strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";
						// Second pass, over the branch's saved rows that have no counted row. The
						// change is minus the target, so target {2,0} on stock {3,1} yields stock
						// {1,1}.
						m_WINVSICH.HISSeek(string.Format(strFormat, id) + strFil);
						while (!m_WINVSICH.eof())
						{
							if (wait != null)
							{
								Application.DoEvents();
								if (wait.Cancelled)
									wait.MeldText = DBCode.DBGetText(100050); // Artikelabgleich wird abgebrochen
							}
							if (m_WINVSICH.GetInt("ID") != id || m_WINVSICH.GetStr("FILIALE") != strFil)
								break;
							strFormat = "{0:D0" + m_WINVAUFN.GetFeldLen("ID") + "}";
							strIArtNr = m_WINVSICH.GetStr("IARTNR");
							strTimeStamp = getTimestamp(strFil, strIArtNr, m_WINVBUCH);
							// Rows that do have a counted row were handled in the first pass, so
							// the full-key seek keeps them out here.
							if (strTimeStamp != null
								&& m_WINVAUFN.HISHartSeek(string.Format(strFormat, id) + strFil + strIArtNr) != DBCode.__r4success)
							{
								bool bBestandAendern = false;
								int[] iBestAenderung = new int[anzGr];
								for (int j = 1; j <= anzGr; j++)
								{
									iBestAenderung[j - 1] = 0 - m_WINVSICH.GetInt(string.Format("BGR{0}", j));
									if (iBestAenderung[j - 1] != 0)
										bBestandAendern = true;
								}

								// Sollbestand- nicht Aufnahmebestand holen
								// (da hier evtl. Anzahl > 0 stehen kann)
								if (artikel.loadWithIArtNr(strIArtNr))
								{
									int[] iBest = artikel.getBestAll(strFil);
									bool bGesetzt = false;

									if (bBestandAendern)
									{
										int[] iNeuBest = new int[anzGr];
										for (int i = 0; i < anzGr; i++)
										{
											iNeuBest[i] = iBest[i] + iBestAenderung[i];
											if (!AI_Einstellungen.MinusBestand)
												// Bei negativen Beständen den Wert auf 0 setzen
												// sonst sind die Werte innerhalb der Bestandsdatei 
												// inkorrekt und die Aufnahmedatei ist original
												if (iNeuBest[i] < 0)
													iNeuBest[i] = 0;
										}
										// Sollbestand der Filiale wird aktualisiert
										bGesetzt = artikel.setBestand(strFil, iNeuBest);
									}

									if (!bBestandAendern || bGesetzt)
									{
										schreibeWInvBuch("0", strFil, strIArtNr, strTimeStamp, iBest, m_WINVBUCH);
										schreibeWInvBuch("1", strFil, strIArtNr, strTimeStamp, iBestAenderung, m_WINVBUCH);
									}
								}
							}
							m_WINVSICH.HISSkip();
						}
						// Set only after both passes, which marks the branch as matched for later
						// calls.
						setAbgleichDatum(aFil, dtDat);

						if (wait != null)
							wait.stepIt();
					}
				}
			}
			catch (TALDEVIKException)
			{
				cntArt = -2;
			}

			return cntArt;
		}


		/* 
		 * Datendateien für Stammdaten aller Ini relevanten Dateien
		 * von TALDEVIK_Des und HIS_SYS_Des zurückdrücken
		 */
		private static string[] getInvStammFiles(string strMandant)
		{
			// Lists the master files for the exchange archive: twelve DBF files from the DBF
			// directory and two MEM files from the MEMO directory. With a mandant name and more
			// than one mandant, FILIALEN.DBF and FGRUPFIL.DBF are copied to the temp directory and
			// rows of branches outside that mandant are deleted from the copies. Slots 5 and 8
			// then point to the copies instead of the originals.
			string dbf = DBCode.GetDBF();
			string mem = DBCode.GetMEMO();

			string[] ret = new string[14];
			ret[0]  = dbf + "ARTIKEL.DBF";
			ret[1]  = dbf + "PREISGRP.DBF";
			ret[2]  = dbf + "ARTDAT.DBF";
			ret[3]  = dbf + "GROESSEN.DBF";
			ret[4]  = dbf + "PERSONAL.DBF";
			ret[5]  = dbf + "FILIALEN.DBF";
			ret[6]  = dbf + "FIRMEN.DBF";
			ret[7]  = dbf + "FGRUPPEN.DBF";
			ret[8]  = dbf + "FGRUPFIL.DBF";
			ret[9]  = dbf + "EAN_CODE.DBF";
			ret[10] = dbf + "MANPRGR.DBF";
			ret[11] = dbf + "MANDANT.DBF";
			ret[12] = mem + "SYSTEM.MEM";
			ret[13] = mem + "ARTIKNR.MEM";

			if (strMandant != null && AI_Mandant.AnzMandanten > 1)
			{
				string[] strFils = AI_Mandant.getFilialen(strMandant);

				// die betreffenden Filialnummern in der Importdatei zulassen
				string tmpDir = AI_DruckBasis.getTmpDir();

				// FILIALEN.DBF
				File.Copy(dbf + "FILIALEN.DBF", tmpDir + "FILIALEN.DBF", true);
				using (DBDatei fils = new DBDatei())
				{
					// Opened exclusively from the temp copy, so only the copy loses rows.
					if (fils.OpenDatei(tmpDir + "FILIALEN.DBF", TaldeVik.DBDatei.EXCLUSIVE, false, false) == TaldeVik.DBDatei.SUCCESS)
					{
						fils.top();
						while (!fils.eof())
						{
							if (!fils.deleted())
							{
								string sFil = fils.GetTrim("NUMMER");
								// Rows with an empty number are kept; the comparison trims both
								// sides.
								if (sFil.Length > 0)
								{
									bool bLoesch = true;
									foreach (string strFil in strFils)
									{
										if (strFil.Trim() == sFil)
										{
											bLoesch = false;
											break;
										}
									}
									if (bLoesch && fils.HISLock())
									{
										fils.LoeschSatz();
										fils.unlock();
									}
								}
							}
							fils.skip();
						}
						fils.close();
						ret[5] = tmpDir + "FILIALEN.DBF";
					}
				}

				// FGRUPFIL.DBF
				File.Copy(dbf + "FGRUPFIL.DBF", tmpDir + "FGRUPFIL.DBF", true);
				using (DBDatei grFils = new DBDatei())
				{
					if (grFils.OpenDatei(tmpDir + "FGRUPFIL.DBF", TaldeVik.DBDatei.EXCLUSIVE, false, false) == TaldeVik.DBDatei.SUCCESS)
					{
						grFils.top();
						while (!grFils.eof())
						{
							if (!grFils.deleted())
							{
								string sFil = grFils.GetTrim("FILIALE");
								if (sFil.Length > 0)
								{
									bool bLoesch = true;
									foreach (string strFil in strFils)
									{
										if (strFil.Trim() == sFil)
										{
											bLoesch = false;
											break;
										}
									}
									if (bLoesch && grFils.HISLock())
									{
										grFils.LoeschSatz();
										grFils.unlock();
									}
								}
							}
							grFils.skip();
						}
						grFils.close();
						ret[8] = tmpDir + "FGRUPFIL.DBF";
					}
				}
			}

			return ret;
		}

		/*
		 * löscht alle benötigten Datendateien (für Inventur aus Sicht Hw.
		 */
		public static bool killDataInvAuf()
		{
			// Shuhdaten
			string shuhPath = Path.Combine(DBCode.GetSCHUH(), "QUABETRA.EXE");
			// Throws a plain Exception if QUABETRA.EXE exists in the GetSCHUH directory, before
			// anything is emptied. Otherwise it empties and reindexes every DBF from the master
			// list, skipping the MEM files, and then PPCINV, each opened exclusively by file name.
			if (File.Exists(shuhPath))
				throw new Exception();
			//hier werden nur Dbfs benötigt
			string[] syncStamm = getInvStammFiles(null);
			foreach (string file in syncStamm)
			{
				if (string.Compare(Path.GetExtension(file), ".DBF", true) != 0)
					continue;
				using (DBDatei dbf = new DBDatei(Path.GetFileName(file), TaldeVik.DBDatei.EXCLUSIVE))
				{
					// A zap over records 1 to recCount covers the whole file.
					dbf.zap(1, dbf.recCount());
					dbf.reindex();
					dbf.close();
				}
			}

			
			using (DBDatei ppcInv = new DBDatei("PPCINV", TaldeVik.DBDatei.EXCLUSIVE))
			{
				ppcInv.zap(1, ppcInv.recCount());
				ppcInv.reindex();
				ppcInv.close();
			}

			return true;
		}

		public static bool exchangeData(bool bExport, string strPath)
		{
			return exchangeData(bExport, strPath, null);
		}

		/// <summary>
		/// Exchanges the master files through Stamm.zip in strPath; a missing directory returns
		/// false. Export copies the files to the temp directory and zips the copies. Import
		/// extracts into the temp directory and copies the files back.
		/// </summary>
		public static bool exchangeData(bool bExport, string strPath, string strMandant)
		{
			if (!Directory.Exists(strPath.Trim()))
				return false;

			string strZipPath = Path.Combine(strPath.Trim(), StammZipName);

			if (bExport)
			{
				string[] syncStamm = getInvStammFiles(strMandant);
				string outPutPath = AI_DruckBasis.getTmpDir();

				for (int i = 0; i < syncStamm.Length; i++)
				{
					string file = syncStamm[i];
					string dest = Path.Combine(outPutPath, Path.GetFileName(file));
					// Files already in the temp directory, such as the mandant copies, are not
					// copied onto themselves; the comparison ignores case.
					if (string.Compare(Path.GetFullPath(file), Path.GetFullPath(dest), true) != 0)
						File.Copy(file, dest, true);
					// The array now lists the temp copies, which are the files passed to
					// createZip.
					syncStamm[i] = dest;
				}
				try
				{
					// A failure to delete the old archive is ignored.
					if (File.Exists(strZipPath))
						File.Delete(strZipPath);
				}
				catch (Exception)
				{ }
				return MidaVik.MidaVik.createZip(strZipPath, syncStamm, true, true);
			}
			
			//import
			if (!File.Exists(strZipPath))
				return false;

			try
			{
				string outPutPath = AI_DruckBasis.getTmpDir();
				// A failed extraction returns false before any file is copied.
				if (!MidaVik.MidaVik.extractZip(strZipPath, outPutPath))
					return false;

				//Dateien kopieren
				foreach (string file in Directory.GetFiles(outPutPath))
				{
					string extension = Path.GetExtension(file);
					if (string.Compare(extension, ".DBF", true) == 0)
					{
						string dest = Path.Combine(DBCode.GetDBF(), Path.GetFileName(file));
						File.Copy(file, dest, true);
						using (DBDatei buchDbf = new DBDatei(Path.GetFileName(file)))
						{
							buchDbf.reindex();
							buchDbf.close();
						}
					}
					else if(string.Compare(extension, ".MEM", true) == 0)
						File.Copy(file, Path.Combine(DBCode.GetMEMO(), Path.GetFileName(file)), true);
				}

				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Creates the header row from the cached fields and returns the new key. Returns 0 when
		/// the table cannot be opened, no key is available or the append fails, and -1 when the
		/// INVENTUR counter is not valid. The counter object is held for the whole insert.
		/// </summary>
		public int insert()
		{
			if (m_WINVENT == null)
				m_WINVENT = new DBDatei("WINVENT");
			if (!m_WINVENT.isValid())
				m_WINVENT.OpenDatei("WINVENT");
			if (!m_WINVENT.isValid())
				return 0;

			bool bAutoAZ = m_WINVENT.SetAutoAZ(false);
			m_WINVENT.select("WINVENT");

			try
			{
				using (AI_Zaehler nummer = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.INVENTUR, true))
				{
					if (!nummer.istGueltig())
						return -1;

					// getNextID reads its own WINVENT handle to find the highest key.
					m_iId = getNextID();
					if (m_iId > 0)
					{
						if (m_WINVENT.NeuAppend() != DBCode.__r4success)
							m_iId = 0;
						else
						{
							string strFormat = "{0:D0" + m_WINVENT.GetFeldLen("ID") + "}";
							m_WINVENT.Put("ID", string.Format(strFormat, m_iId));
							m_WINVENT.flush();

							// Set before insertFilialen, which reaches getFilter; getFilter builds
							// a filter only when Persistent is true.
							m_bIstPersistent = true;

							if (m_strName != null)
								m_WINVENT.Put("NAME", m_strName);
							if (m_strText != null)
								m_WINVENT.Put("TEXT", m_strText);

							// Fields still at their not-loaded marker are left empty in the new
							// row.
							if (m_dtStichtag != DateTime.MaxValue)
								m_WINVENT.PutDatum("STICHTAG", m_dtStichtag);

							if (m_dtBestDatum != DateTime.MaxValue)
								m_WINVENT.PutDatum("BESTDATUM", m_dtBestDatum);

							if (m_iFilterId > 0)
							{
								strFormat = "{0:D0" + m_WINVENT.GetFeldLen("FILTERID") + "}";
								m_WINVENT.Put("FILTERID", string.Format(strFormat, m_iFilterId));
							}

							insertFilialen();

							// New rows are created at version 1.1, so aktualisiereVersion leaves
							// them alone.
							m_WINVENT.Put("VERSION", 1.1);

							int iNutzer = ((USR_User) USR_HisMandant.Exemplar()).GetId();
							// A negative user id is not written.
							if (iNutzer >= 0)
							{
								strFormat = "{0:D0" + m_WINVENT.GetFeldLen("LASTUSER") + "}";
								m_WINVENT.Put("LASTUSER", string.Format(strFormat, iNutzer));
							}

							m_WINVENT.SchreibeAZ();
							m_WINVENT.unlock();
						}
					}
					nummer.UnLockZaehler();
				}
			}
			finally
			{
				m_WINVENT.SetAutoAZ(bAutoAZ);
			}
			return m_iId;
		}

		/*
		* Löschen des Inventurrahmens
		*/
		public bool loesche(bool bMitAufnahmenLoeschen)
		{
			// Deletes the run in this order: counted rows and PPCINV entries, saved target rows,
			// branch rows and the filter record. It then detaches bookings by blanking INV_ID and
			// finally deletes the header. Returns true, and resets the object, only when the
			// header was deleted; earlier steps stay done if it fails.
			int id = getId(true);
			if (id <= 0)
				return false;

			bool bRet = false;

			if (m_WINVSICH == null)
				m_WINVSICH = new DBDatei("WINVSICH");
			if (!m_WINVSICH.isValid())
				m_WINVSICH.OpenDatei("WINVSICH");

			if (m_WINVFIL == null)
				m_WINVFIL = new DBDatei("WINVFIL");
			if (!m_WINVFIL.isValid())
				m_WINVFIL.OpenDatei("WINVFIL");

			if (m_WINVBUCH == null)
				m_WINVBUCH = new DBDatei("WINVBUCH");
			if (!m_WINVBUCH.isValid())
				m_WINVBUCH.OpenDatei("WINVBUCH");

			loescheIstBestand(bMitAufnahmenLoeschen);

			// Löschen des SollIstBestandes
			m_WINVSICH.select("WINVSICH");
			string strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";
			
			if (m_WINVSICH.HISSeek(string.Format(strFormat, id)) == DBCode.__r4success)
			{
				int iRec = 0;
				while (!m_WINVSICH.eof() && (id == m_WINVSICH.GetInt("ID")))
				{
					if (m_WINVSICH.HISSkip() == DBCode.__r4success)
						iRec = m_WINVSICH.recNo();
					else
						iRec = 0;
					m_WINVSICH.HISSkip(-1);

					if (m_WINVSICH.HISLock())
					{
						m_WINVSICH.LoeschSatz();
						m_WINVSICH.unlock();
					}

					if (iRec <= 0)
						break;
					else
						m_WINVSICH.go(iRec);
				}
			}

			// Löschen der Filialliste
			m_WINVFIL.select("WINVFIL");
			strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("ID") + "}";
							
			if (m_WINVFIL.HISSeek(string.Format(strFormat, id)) == DBCode.__r4success)
			{
				int iRec = 0;
				while (!m_WINVFIL.eof() && (id == m_WINVFIL.GetInt("ID")))
				{
					if (m_WINVFIL.HISSkip() == DBCode.__r4success)
						iRec = m_WINVFIL.recNo();
					else
						iRec = 0;
					m_WINVFIL.HISSkip(-1);

					if (m_WINVFIL.HISLock())
					{
						m_WINVFIL.LoeschSatz();
						m_WINVFIL.unlock();
					}

					if (iRec <= 0)
						break;
					else
						m_WINVFIL.go(iRec);
				}
			}

			// Löschen des Filters
			using (AI_FilterXt filter = getFilter(false))
			{
				if (filter != null)
					filter.deleteRec();
			}
			// Löschen der Buchungen
			m_WINVBUCH.select("WINVBUID");
			strFormat = "{0:D0" + m_WINVBUCH.GetFeldLen("INV_ID") + "}";
			
			if (m_WINVBUCH.HISSeek(string.Format(strFormat, id)) == DBCode.__r4success)
			{
				int iRec = 0;
				while (!m_WINVBUCH.eof() && (id == m_WINVBUCH.GetInt("INV_ID")))
				{
					if (m_WINVBUCH.HISSkip() == DBCode.__r4success)
						iRec = m_WINVBUCH.recNo();
					else
						iRec = 0;
					m_WINVBUCH.HISSkip(-1);

					if (m_WINVBUCH.HISLock())
					{
						// Bookings are kept; only their link to the run is cleared.
						m_WINVBUCH.Put("INV_ID", "");
						m_WINVBUCH.unlock();
					}

					if (iRec <= 0)
						break;
					else
						m_WINVBUCH.go(iRec);
				}
				m_WINVBUCH.HISSkip();
			}

			// Löschen des Inventurrahmens
			m_WINVENT.select("WINVENT");
			strFormat = "{0:D0" + m_WINVENT.GetFeldLen("ID") + "}";
							
			// A full-key seek, so only the exact header is deleted.
			if (m_WINVENT.HISHartSeek(string.Format(strFormat, id)) == DBCode.__r4success)
			{
				if (m_WINVENT.HISLock())
				{
					bRet = true;
					m_WINVENT.LoeschSatz();
					m_WINVENT.unlock();
				}
			}

			if (bRet)
				reset();

			return bRet;
		}

		/*
		 * Prüft anhand der Tabelle WINVENT
		 * ob der gewünschte Name noch nicht vergeben ist
		 * rückgabe ist der Wert des primären Index der Tablle im Namen Feld
		 * Rückgabe -1 im Fehlerfall,
		 * Ausgang wenn nicht vergeben
		 */
		public static bool istNameFrei(string strName, ref int iId)
		{ 
			// Scans every header, comparing trimmed names. A match returns false and sets iId to
			// that header's key, and no match returns true with iId -1. An unopened table returns
			// false with iId -1, so callers tell the cases apart by iId.
			using (DBDatei inve = new DBDatei("WINVENT"))
			{
				if (!inve.isValid())
				{
					iId = -1;
					return false;
				}
				inve.select("WINVENT");
				inve.HISTop();
				string str = strName.Trim();
				while (!inve.eof())
				{
					if (inve.GetStr("NAME").Trim() == str)
					{
						iId = inve.GetInt("ID");
						return false;
					}
					inve.HISSkip();
				}
				iId = -1;
				return true;
			}
		}

		// liefert eine Liste der Inventuren
		public static AI_Inventur[] getInventurenListe()
		{
			// Builds one object per header row from the top of the WINVENT index, through the
			// protected constructor. An unopened table gives an empty array. Each object carries
			// its own settings object.
			ArrayList list = new ArrayList();
			DBDatei inve = new DBDatei("WINVENT");
			if (inve.isValid())
			{
				inve.select("WINVENT");
				inve.HISTop();
				while (!inve.eof())
				{
					list.Add(new AI_Inventur(inve));
					inve.HISSkip();
				}
				inve.close();
			}

			AI_Inventur[] ret = new AI_Inventur[list.Count];
			for (int i = 0; i < list.Count; i++)
				ret[i] = (AI_Inventur) list[i];
			return ret;
		}

		/*
		 * schreibt aktuellen Bestand in die WINVSICH.PPC
		 */
		public bool sichereBestand(string[] vFilalen, AI_Filter.FILTER[] vArtikel, HISForm.Tools.AI_WaitForm wait)
		{
			// Uses today as the snapshot date.
			return sichereBestand(vFilalen, vArtikel, System.DateTime.Today, wait);
		}

		public bool sichereBestand(string[] vFilialen, MiroRo.Filter.AI_Filter.FILTER[] vArtikel, DateTime dt, HISForm.Tools.AI_WaitForm wait)
		{
			// Works in two phases. First, each listed branch row is found or appended and gets ID,
			// FILIALE and ANGELEGT = dt, and the header gets BESTDATUM = dt; a lock or append
			// failure here returns false at once, keeping earlier branches. Then each article's
			// current stock, minus the getAuswahlmenge quantities, is saved into WINVSICH per
			// branch and added to ANZSOLL. Returns false if no branch was written or a later row
			// failed.
			if (!Persistent)
				return false;
			if (vFilialen == null || vArtikel == null)
				return false;

			bool bRet = false;

			AI_Artikel artikel = null;
			AI_Umlager umlager = null;
			AI_Einstellungen settings = null;
			DBDatei invSi = null;
			try
			{
				invSi = new DBDatei("WINVSICH");
				if(!invSi.isValid())
					return false;
				invSi.select("WINVSICH");
				invSi.SetAutoAZ(false);

				if (wait != null)
				{
					wait.Minimum = 0;
					wait.Maximum = vFilialen.Length;
					wait.Step = 1;
					wait.Value = 0;
					wait.NachfrageAbbrechen = false;
				}
				string progFil = DBCode.DBGetText(879);

				//Filialliste fuehren
				foreach (string strFil in vFilialen)
				{
					if (wait != null)
					{
						wait.MeldText = string.Format(progFil, strFil);
						wait.stepIt();
					}
					// seekFiliale leaves m_WINVFIL on the branch row; a missing row is appended
					// instead.
					if (seekFiliale(strFil) == DBCode.__r4success)
					{
						if (!m_WINVFIL.HISLock())
							return false;
					}
					else if (m_WINVFIL.NeuAppend() != DBCode.__r4success)
						return false;

					bRet = true;
					bool bSaveAZ = m_WINVFIL.SetAutoAZ(false);
					string strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("ID") + "}";
					// ID and FILIALE are written even on an existing row, padded to their field
					// widths.
					m_WINVFIL.Put("ID", string.Format(strFormat, getId()));
					strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("FILIALE") + "}";
					m_WINVFIL.Put("FILIALE", string.Format(strFormat, Convert.ToInt32(strFil)));
					m_WINVFIL.PutDatum("ANGELEGT", dt);
					m_WINVFIL.SchreibeAZ();
					m_WINVFIL.unlock();
					m_WINVFIL.SetAutoAZ(bSaveAZ);
				}
				if (bRet && seekIt(false) == DBCode.__r4success && m_WINVENT.HISLock())
				{
					m_WINVENT.PutDatum("BESTDATUM", dt);
					m_WINVENT.unlock();
				}

				if (bRet)
				{
					bool bMinusBestand = AI_Einstellungen.MinusBestand;
					artikel = new AI_Artikel();
					if (wait != null)
					{
						wait.Minimum = 0;
						// Two steps per article, one at the start of its loop and one at the end.
						wait.Maximum = vArtikel.Length * 2;
						wait.Step = 1;
						wait.Value = 0;
					}
					progFil = DBCode.DBGetText(880);
					settings = new AI_Einstellungen();
					// When settings.getSalamander() is true, each article step is logged with
					// Write_Prot to a file named InvSich_, followed by the NAME environment
					// variable and .prt.
					if (settings.getSalamander())
						DBCode.Write_Prot("Inventur " + getName(),  "InvSich_" + ((Environment.GetEnvironmentVariable("NAME") == null)?
							string.Empty:Environment.GetEnvironmentVariable("NAME")) + ".prt", true);
					foreach (AI_Filter.FILTER filter in vArtikel)
					{
						if (settings.getSalamander())
							DBCode.Write_Prot(filter.m_rfStrIArtNr + " " + settings.getArtikelMitMaske(filter.m_rfStrArtikNr),  "InvSich_" + ((Environment.GetEnvironmentVariable("NAME") == null)?
								string.Empty:Environment.GetEnvironmentVariable("NAME")) + ".prt", true);
						if (wait != null)
						{
							wait.MeldText = string.Format(progFil, settings.getArtikelMitMaske(filter.m_rfStrArtikNr));
							wait.stepIt();
						}
						if (artikel.loadWithIArtNr(filter.m_rfStrIArtNr))
						{
							if (settings.getSalamander())
								DBCode.Write_Prot("Erfolreich geladen.",  "InvSich_" + ((Environment.GetEnvironmentVariable("NAME") == null)?
									string.Empty:Environment.GetEnvironmentVariable("NAME")) + ".prt", true);
							// With a single branch, only that branch's stock is read. With
							// several, getAllFilBestVerk returns the stock of every branch at
							// once.
							if (vFilialen.Length == 1)
							{
								//wenn nur eine Filiale inventiert wird (invbest)
								string strFil = vFilialen[0];
								// Sollbestand 
								int[] iBest = artikel.getBestAll(strFil);
								// Auswahlmengen Filiale
								if (iBest != null)
								{
									int iFil = Convert.ToInt32(strFil);
									SortedList listAusw;
									artikel.getAuswahlmenge(out listAusw);
									int[] iAusw = (int[]) listAusw[iFil];
									List<int> brAnf = null;
									if (settings.getBestaetAnf())
									{
										if (umlager == null)
											umlager = new AI_Umlager();
										brAnf = umlager.VersandteAnforderungen(artikel.getIArtNr(), strFil);
									}
									bool bIns = false;
									int iSum = 0;
									int iSatz = 0;
									// A row is written when any size, after subtracting the
									// getAuswahlmenge quantities and, with getBestaetAnf, the
									// VersandteAnforderungen quantities, is positive, or nonzero
									// with MinusBestand. Stock {3,1}, selection {1,1} and requests
									// {2,0} give {0,0}, so nothing is written.
									for (int i = 0; !bIns && i < iBest.Length; i++)
									{
										iSatz = iBest[i];
										if (iAusw != null)
											iSatz -= iAusw[i];
										if (brAnf != null)
											iSatz -= brAnf[i];
										if (iSatz > 0 || (bMinusBestand && iSatz != 0))
											bIns = true;
									}

									if (bIns)
									{
										string strFormat = "{0:D0" + invSi.GetFeldLen("ID") + "}"
											+ "{1:D0" + invSi.GetFeldLen("IARTNR") + "}"
											+ "{2:D0" + invSi.GetFeldLen("FILIALE") + "}";
										// Full key of run id, article number and branch number,
										// each zero-padded to its field width. The article number
										// must parse as an integer.
										if (invSi.HISHartSeek(string.Format(strFormat, m_iId, Convert.ToInt32(filter.m_rfStrIArtNr), iFil)) == DBCode.__r4success)
										{
											if (!invSi.HISLock())
												bRet = false;
										}
										else if (invSi.NeuAppend() != DBCode.__r4success)
											bRet = false;
										else
										{
											strFormat = "{0:D0" + invSi.GetFeldLen("ID") + "}";
											invSi.Put("ID", string.Format(strFormat, getId()));
											strFormat = "{0:D0" + invSi.GetFeldLen("IARTNR") + "}";
											invSi.Put("IARTNR", string.Format(strFormat, Convert.ToInt32(filter.m_rfStrIArtNr)));
											strFormat = "{0:D0" + invSi.GetFeldLen("FILIALE") + "}";
											invSi.Put("FILIALE", string.Format(strFormat, iFil));

										}
										// Once a lock or append fails, bRet stays false, and this
										// single-branch write is skipped for every later article
										// too.
										if (bRet)
										{
											// The written values subtract only the getAuswahlmenge
											// quantities. Sizes that end at zero or below, without
											// MinusBestand, are not written, so an existing row
											// keeps its old value there. ANZSOLL grows by the
											// written sum, also when an existing row was
											// overwritten.
											for (int i = 0; i < iBest.Length; i++)
											{
												// Warenauswahl abziehen
												if (iAusw != null)
													iBest[i] -= iAusw[i];
												if (iBest[i] > 0 || (bMinusBestand && iBest[i] != 0))
												{
													invSi.PutGr("BGR" + (i + 1), iBest[i]);
													iSum += iBest[i];
												}
											}
											invSi.SchreibeAZ();
											invSi.unlock();

											if (seekFiliale(strFil) == DBCode.__r4success)
												if (m_WINVFIL.HISLock())
												{
													m_WINVFIL.Put("ANZSOLL", m_WINVFIL.GetInt("ANZSOLL") + iSum);
													m_WINVFIL.unlock();
												}

										}
									}
									else if (settings.getSalamander())
										DBCode.Write_Prot("Kein Bestand vorhanden.",  "InvSich_" + ((Environment.GetEnvironmentVariable("NAME") == null)?
											string.Empty:Environment.GetEnvironmentVariable("NAME")) + ".prt", true);

								}
								else if (settings.getSalamander())
									DBCode.Write_Prot("Kein Bestand vorhanden.",  "InvSich_" + ((Environment.GetEnvironmentVariable("NAME") == null)?
										string.Empty:Environment.GetEnvironmentVariable("NAME")) + ".prt", true);
							}
							else
							{
								//"normal" inventiert filialweise
								SortedList fbest, auswbest;
								if (artikel.getAllFilBestVerk(out fbest, out auswbest))
								{
									SortedList fauswahl;
									artikel.getAuswahlmenge(out fauswahl);
									SortedList<int, List<int>> brAnf = null;
									if (settings.getBestaetAnf())
									{
										if (umlager == null)
											umlager = new AI_Umlager();
										// Keys are the numeric branch numbers; branches that do
										// not parse are left out of the map.
										brAnf = new SortedList<int,List<int>>();
										foreach (string aFil in vFilialen)
										{
											try
											{
												int iFil = Convert.ToInt32(aFil);
												brAnf.Add(iFil, null);
											}
											catch (Exception) {}
										}
										// Ich will, dass die Werte im Array nicht benutzt werden.
										// Das Argument hat also nur den Zweck, Clients zu signalisieren,
										// dass hier intern eine Liste vorhanden ist, um so einen doppelten Aufruf zu vermeiden
										umlager.VersandteAnforderungen(artikel.getIArtNr(), brAnf);
									}

									foreach (string aFil in vFilialen)
									{
										int iFil = Convert.ToInt32(aFil);
										int[] iBest = (int[]) fbest[iFil];
										if (iBest != null)
										{
											int[] iAusw = (int[]) fauswahl[iFil];
											bool bIns = false;
											int iSatz = 0;
											for (int i = 0; !bIns && i < iBest.Length; i++)
											{
												iSatz = iBest[i];
												if (iAusw != null)
													iSatz -= iAusw[i];
												if (brAnf != null && brAnf[iFil] != null)
													iSatz -= brAnf[iFil][i];
												if (iSatz > 0 || (bMinusBestand && iSatz != 0))
													bIns = true;
											}

											if (bIns)
											{
												string strFormat = "{0:D0" + invSi.GetFeldLen("ID") + "}"
													+ "{1:D0" + invSi.GetFeldLen("IARTNR") + "}"
													+ "{2:D0" + invSi.GetFeldLen("FILIALE") + "}";
												if (invSi.HISHartSeek(string.Format(strFormat, m_iId, Convert.ToInt32(filter.m_rfStrIArtNr), Convert.ToInt32(aFil))) == DBCode.__r4success)
												{
													if (!invSi.HISLock())
													{
														bRet = false;
														// A failure leaves the branch loop for this article
														// only; the next article is still processed.
														break;
													}
												}
												else if (invSi.NeuAppend() != DBCode.__r4success)
												{
													bRet = false;
													break;
												}
												else
												{
													strFormat = "{0:D0" + invSi.GetFeldLen("ID") + "}";
													invSi.Put("ID", string.Format(strFormat, getId()));
													strFormat = "{0:D0" + invSi.GetFeldLen("IARTNR") + "}";
													invSi.Put("IARTNR", string.Format(strFormat, Convert.ToInt32(filter.m_rfStrIArtNr)));
													strFormat = "{0:D0" + invSi.GetFeldLen("FILIALE") + "}";
													invSi.Put("FILIALE", string.Format(strFormat, Convert.ToInt32(aFil)));
												}
												int iSum = 0;
												for (int i = 0; i < iBest.Length; i++)
												{
													if (iAusw != null)
														iBest[i] -= iAusw[i];
													if (iBest[i] > 0 || (bMinusBestand && iBest[i] != 0))
													{
														invSi.PutGr("BGR" + (i + 1), iBest[i]);
														iSum += iBest[i];
													}
												}
												invSi.SchreibeAZ();
												invSi.unlock();

												if (seekFiliale(aFil) == DBCode.__r4success)
													if (m_WINVFIL.HISLock())
												{
													m_WINVFIL.Put("ANZSOLL", m_WINVFIL.GetInt("ANZSOLL") + iSum);
													m_WINVFIL.unlock();
												}

											}

										}
									}
								}
							}
						}
						else if (settings.getSalamander())
							DBCode.Write_Prot("Fehler beim Laden",  "InvSich_" + ((Environment.GetEnvironmentVariable("NAME") == null)?
								string.Empty:Environment.GetEnvironmentVariable("NAME")) + ".prt", true);

						if (wait != null)
							wait.stepIt();
					}
				}
			}
			finally
			{
				// The local WINVSICH handle is closed and the helper objects disposed on every
				// exit, including the early false returns.
				if (invSi != null && invSi.isValid())
					invSi.close();
				if (artikel != null)
					artikel.Dispose();
				if (umlager != null)
					umlager.Dispose();
				if (settings != null)
					settings.Dispose();
			}

			return bRet;
		}

		/*
		 * Korrigiert den Erfassungsbestand für die Filiale
		 * Die Dateien WE, Lieferschein, Korrekturbelege etc.
		 * werden dafür ausgewertet.
		 */
		public bool korrigiereSollBestand(string strFil, MiroRo.Filter.AI_Filter.FILTER[] vArtikel, DateTime dtNeuesBestDatum, HISForm.Tools.AI_WaitForm wait)
		{
			// Moves a branch snapshot back from its ANGELEGT date to the earlier dtNeuesBestDatum.
			// For each article, the helpers add up the movements from the new date through the day
			// before the old one, and non-zero results are applied to the saved target row.
			// Finally ANGELEGT becomes the new date and ANZSOLL grows by the summed correction.
			// Returns false on invalid dates, a missing or locked branch row, or a failing helper.
			string strProt = DBCode.DBGetText(104, 1, 20); //Korrektur bearbeitet:
			if (wait != null)
			{
				wait.Maximum = vArtikel.Length;
				wait.Minimum = 0;
				wait.Value = 0;
				wait.Step = 1;
				wait.NachfrageAbbrechen = false;
				wait.MeldText = string.Format(strProt, 0);
			}
			if (!Persistent)
				return false;
			if (strFil == null || vArtikel == null)
				return false;

			// The new date must be a real date not after today. The old date must be set and
			// strictly later, so only earlier snapshot dates are accepted.
			if (dtNeuesBestDatum == DateTime.MaxValue || dtNeuesBestDatum == DateTime.MinValue
				|| dtNeuesBestDatum > DateTime.Today)
			// dtNeuesBestDatum korrekt gesetzt?
                return false;

			DateTime dtAltesBestDatum = getSichtagsDatum(strFil); 
			if (dtAltesBestDatum == DateTime.MaxValue || dtAltesBestDatum == DateTime.MinValue)
				return false;
			if (dtAltesBestDatum <= dtNeuesBestDatum)
                return false;

			// A separate WINVSICH handle is used and disposed in finally. The helpers use other
			// handles, so m_WINVFIL stays on the branch row locked below until the final writes.
			DBDatei winvSich = new DBDatei("WINVSICH");
			if (!winvSich.isValid())
				return false;
			winvSich.select("WINVSICH");
			winvSich.SetAutoAZ(false);
			bool bRet = true;
			try
			{
				if (seekFiliale(strFil) != DBCode.__r4success)
					return false;
				if (!m_WINVFIL.HISLock())
					return false;
				int cnt = 0;
				int iSummeBestand = 0;

				// One correction array is reused for every article and cleared before each.
				int[] iKorBest = new int[m_Einstellungen.getMaxGroesse()];
				foreach (AI_Filter.FILTER aFil in vArtikel)
				{
					// Bestand wird korrigiert:
					// Warenein-, Verkaufs-, Reklamations-, Umlagerungs-Buchungen
					// sowie Anforderungen und Anlieferungen einbeziehen
					// Bestandskorrekturen werden völlig ausgeblendet
					for (int i = 0; i < iKorBest.Length; i++)
						iKorBest[i] = 0;
					// Each helper adds into the same array and stops the chain with false when its
					// table cannot be opened. A snapshot moved from day 10 to day 7 covers days 7
					// to 9: four received pieces give -4, and two sales give +2.
					bRet = korrigiereUmWareneingang(dtAltesBestDatum, dtNeuesBestDatum, strFil, aFil.m_rfStrIArtNr, iKorBest);
					if (bRet)
						bRet = korrigiereUmVerkRckn(dtAltesBestDatum, dtNeuesBestDatum, strFil, aFil.m_rfStrIArtNr, iKorBest);
					if (bRet)
						bRet = korrigiereUmBestKorr(dtAltesBestDatum, dtNeuesBestDatum, strFil, aFil.m_rfStrIArtNr, iKorBest);
					if (bRet)
						bRet = korrigiereUmWV(dtAltesBestDatum, dtNeuesBestDatum, strFil, aFil.m_rfStrIArtNr, iKorBest);
					if (bRet)
						bRet = korrigiereUmRekl(dtAltesBestDatum, dtNeuesBestDatum, strFil, aFil.m_rfStrIArtNr, iKorBest);

					if (bRet)
					{
						bool beenden = false;
						for (int i = 0; i < iKorBest.Length; i++)
						{
							if (iKorBest[i] != 0)
							{
								beenden = true;
								iSummeBestand += iKorBest[i];
							}
						}

						if (beenden)
						{
							// Bestand der Filiale korrigieren
							bRet = korrigiereBestandSatz(winvSich, aFil.m_rfStrIArtNr, strFil, iKorBest);
							if (wait != null)
								wait.MeldText = string.Format(strProt, ++cnt);
						}
					}
					// The first failing article ends the run. Corrections already applied to other
					// articles stay, but ANGELEGT and ANZSOLL are not updated.
					if (!bRet)
						break;
					if (wait != null)
					{
						Application.DoEvents();
						wait.stepIt();
					}
				}

				if (bRet)
				{
					// Written while the branch row is still locked; the finally block unlocks it.
					m_WINVFIL.PutDatum("ANGELEGT", dtNeuesBestDatum);
					m_WINVFIL.Put("ANZSOLL", m_WINVFIL.GetInt("ANZSOLL") + iSummeBestand);
				}
			}
			catch (TALDEVIKException)
			{
				bRet = false;
			}
			finally
			{
				if (m_WINVFIL != null && m_WINVFIL.isValid())
					m_WINVFIL.unlock();
				if (winvSich != null)
				{
					if (winvSich.isValid())
						winvSich.close();
					winvSich.Dispose();
				}
			}
			return bRet;
		}
		#endregion // Functions

		#region Internals

		/// <summary>
		/// Opens WINVENT when needed and seeks the header by padded key only if the table was just
		/// opened or bForceIt is set. Otherwise it returns success and relies on the handle still
		/// standing on this header from an earlier seek. Returns -1 without a key, and passes on
		/// open, select or seek codes.
		/// </summary>
		protected int seekIt(bool bForceIt)
		{
			bool bNewOpen = false;
			int iRet = DBCode.__r4success;
			if (m_iId <= 0)
				return -1;

			if (m_WINVENT == null)
				m_WINVENT = new DBDatei();
			if (!m_WINVENT.isValid())
			{
				iRet = m_WINVENT.OpenDatei("WINVENT");
				if (iRet == DBCode.__r4success)
					bNewOpen = true;
				else
					return iRet;
			}

			if (!m_WINVENT.isValid())
				return -1;

			if (bNewOpen || bForceIt)
			{
				iRet = m_WINVENT.select("WINVENT");
				if (iRet != DBCode.__r4success)
					return iRet;
				string strFormat = "{0:D0" + m_WINVENT.GetFeldLen("ID") + "}";
				iRet = m_WINVENT.HISHartSeek(string.Format(strFormat, m_iId));
			}

			return iRet;
		}

		/// <summary>
		/// Always reselects the WINVFIL index and seeks the full key of padded run id and padded
		/// branch number. The branch is parsed as an integer, so "7" and "007" find the same row;
		/// empty or blank input returns -1.
		/// </summary>
		protected int seekFiliale(string strFil)
		{
			int iRet = DBCode.__r4success;
			if (m_iId <= 0)
				return -1;
			if (strFil == null || strFil.Trim() == string.Empty)
				return -1;

			if (m_WINVFIL == null)
				m_WINVFIL = new DBDatei("WINVFIL");
			if (!m_WINVFIL.isValid())
			{
				iRet = m_WINVFIL.OpenDatei("WINVFIL");
				if (iRet != DBCode.__r4success)
					return iRet;
			}
			iRet = m_WINVFIL.select("WINVFIL");
			if (iRet != DBCode.__r4success)
				return iRet;
			string strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("ID") + "}{1:D0" + m_WINVFIL.GetFeldLen("FILIALE") + "}";
			iRet = m_WINVFIL.HISHartSeek(string.Format(strFormat, m_iId, Convert.ToInt32(strFil)));
			return iRet;
		}

		/// <summary>
		/// Proposes the next header key: 1 for an empty table or a deleted last row, and otherwise
		/// the last key in index order plus one; a blank last key gives 0. When the next key
		/// exceeds the field capacity, 10 to the width minus 1 (9999 for width 4), keys are scanned
		/// from the top for the first gap: keys 1, 2 and 4 give 3, and a first key of 2 gives 1.
		/// </summary>
		protected int getNextID()
		{
			int iNext = 0;

			DBDatei invent = new DBDatei("WINVENT");
			if (!invent.isValid())
				return 0;
			invent.select("WINVENT");
			if (invent.bottom() != DBCode.__r4success || invent.deleted())
				iNext = 1;
			else
			{
				string iLet = invent.GetStr("ID");
				if (iLet.Trim() != string.Empty)
				{
					int maxZahl = Convert.ToInt32(Math.Pow(10.0, invent.GetFeldLen("ID")) - 1.0);
					iNext = Convert.ToInt32(iLet) + 1;
					if (iNext > maxZahl)
					{
						// Neue Zahl wird gesucht
						invent.HISTop();
						if (!invent.eof())
						{
							int idx = 0;
							int oidx = 0;
							do
							{
								idx = Convert.ToInt32(invent.GetStr("ID"));
								if (idx > oidx + 1)
								{
									// Keine lückenlose Verkettung
									iNext = oidx + 1;
									break;
								}
								oidx = idx;
								invent.HISSkip();
							} while (!invent.eof());
						}
					}
				}
			}
			invent.close();
			invent.Dispose();
			return iNext;
		}

		// Zeitstempel nach Uhr bilden
		// Abbruch nach 60 Sekunden
		private string getTimestamp(string strFil, string strArtikel, DBDatei WINVBUCH)
		{
			// Builds a key of branch, article, a timestamp and "0", and returns the timestamp part
			// for the first key not yet in WINVBUCH. The timestamp is the year modulo 1000, month,
			// day, hour and minute, each at least two digits, plus a seconds value raised by one
			// for each taken slot. The loop does not wait: starting at second 58, it tries 58, 59
			// and 60, then returns null.
			DateTime now = DateTime.Now;
			int sekunde = now.Second;

			do
			{
				StringBuilder strTmp = new StringBuilder(strFil);
				strTmp.Append(strArtikel);

				StringBuilder strTimestamp = new StringBuilder();
				strTimestamp.AppendFormat("{0:D02}", (now.Year % 1000));
				strTimestamp.AppendFormat("{0:D02}", now.Month);
				strTimestamp.AppendFormat("{0:D02}", now.Day);
				strTimestamp.AppendFormat("{0:D02}", now.Hour);
				strTimestamp.AppendFormat("{0:D02}", now.Minute);
				strTimestamp.AppendFormat("{0:D02}", sekunde);
				strTmp.Append(strTimestamp);
				strTmp.Append("0");

				// The lookup uses whichever WINVBUCH index the caller selected.
				if (WINVBUCH.HISHartSeek(strTmp.ToString()) == DBCode.__r4success)
					// Satz existiert bereits
					sekunde++;
				else
					// Zeitstempel zurückgeben
					return strTimestamp.ToString();
			} while (sekunde <= 60);

			return null;
		}

		/// <summary>
		/// Appends one booking row of the given type for this run, writing only non-zero sizes, and
		/// restores the previous AutoAZ setting. Returns false only when the append fails.
		/// </summary>
		private bool schreibeWInvBuch(string strSatzTyp, string strFil, string strIArtNr, string strTimeStamp, int[] viBest, DBDatei WINVBUCH)
		{
			bool bSaveAZ = true;
			try
			{
				bSaveAZ = WINVBUCH.SetAutoAZ(false);
				if (WINVBUCH.NeuAppend() != DBCode.__r4success)
					return false;
				WINVBUCH.Put("IARTNR", strIArtNr);
				WINVBUCH.Put("FILIALE", strFil);
				WINVBUCH.Put("TIMESTAMP", strTimeStamp);
				WINVBUCH.Put("SATZTYP", strSatzTyp);
				string strFormat = "{0:D0" + WINVBUCH.GetFeldLen("INV_ID") + "}";
				WINVBUCH.Put("INV_ID", string.Format(strFormat, getId()));

				for (int i = 0; i < viBest.Length; i++)
				{
					if (viBest[i] != 0)
						WINVBUCH.PutGr("BGR" + (i + 1), viBest[i]);
				}
				WINVBUCH.SchreibeAZ();
				WINVBUCH.unlock();
			}
			finally
			{
				WINVBUCH.SetAutoAZ(bSaveAZ);
			}
			return true;
		}


		/// <summary>
		/// Removes the snapshot of each listed branch that is not yet matched. It deletes the
		/// branch's WINVSICH rows, calls PutDatum("ANGELEGT", true) and sets ANZSOLL to 0. Returns
		/// 0 on success, -1 when WINVSICH cannot be opened, -2 when a row cannot be locked or a
		/// TALDEVIKException occurs, and -3 when cancelled. Branches processed before a failure
		/// stay rolled back.
		/// </summary>
		public int rollbackBestandsSich(string[] vStrFilialen, HISForm.Tools.AI_WaitForm wait)
		{
			int i = 0;

			try
			{
				if (m_WINVSICH == null)
					m_WINVSICH = new DBDatei("WINVSICH");
				if (!m_WINVSICH.isValid())
					m_WINVSICH.OpenDatei("WINVSICH");
				if (!m_WINVSICH.isValid())
					return -1;

				m_WINVSICH.select("WINVSFIL");

				if (wait != null)
				{
					// Two steps per branch, one at its start and one at its end; matched branches
					// take only the first.
					wait.Maximum = vStrFilialen.Length * 2;
					wait.Minimum = 0;
					wait.Value = 0;
					wait.Step = 1;
				}
				string progFil = DBCode.DBGetText(892);
				int id = getId();
				string strFormat = "{0:D0" + m_WINVSICH.GetFeldLen("ID") + "}";

				foreach (string strFil in vStrFilialen)
				{
					if (wait != null)
					{
						if (wait.Cancelled)
						{
							i = -3;
							break;
						}
						wait.stepIt();
					}

					if (getAbgleichDatum(strFil, true) != DateTime.MinValue)
						continue;

					if (wait != null)
						wait.MeldText = string.Format(progFil, strFil);

					if (m_WINVSICH.HISSeek(string.Format(strFormat, id) + strFil) == DBCode.__r4success)
					{
						while (!m_WINVSICH.eof())
						{
							if (wait != null)
							{
								Application.DoEvents();
								if (wait.Cancelled)
									wait.MeldText = DBCode.DBGetText(100050); // Artikelabgleich wird abgebrochen
							}

							int iNext = 0;
							// Remembers the next record number before going back to delete the
							// current row. After the jump, it checks that the next row still
							// belongs to this run and branch.
							int iRec = m_WINVSICH.recNo();

							if (m_WINVSICH.HISSkip() == DBCode.__r4success)
								iNext = m_WINVSICH.recNo();
							else
								iNext = 0;

							m_WINVSICH.go(iRec);

							if (!m_WINVSICH.HISLock())
							{
								i = -2;
								break;
							}
							m_WINVSICH.LoeschSatz();
							m_WINVSICH.unlock();

							if (iNext == 0)
								break;
							m_WINVSICH.go(iNext);

							if ((m_WINVSICH.GetInt("ID") != id)
								|| (strFil != m_WINVSICH.GetStr("FILIALE")))
								break;
						}
					}
					if (i < 0)
						break;

					// ersetze Anzahl in WINVFIL
					if (seekFiliale(strFil) == DBCode.__r4success)
					{
						if (!m_WINVFIL.HISLock())
						{
							i = -2;
							break;
						}
						m_WINVFIL.PutDatum("ANGELEGT", true);
						m_WINVFIL.Put("ANZSOLL", 0);
						m_WINVFIL.unlock();
					}

					if (wait != null)
						wait.stepIt();
				}
			}
			catch (TALDEVIKException)
			{
				i = -2;
			}

			return i;
		}

		/// <summary>
		/// Reverses the booking pairs of each listed branch. A type 0 row holds the stock before
		/// matching, and the row after it holds the type 1 change. Unless a type 2 row follows, the
		/// change is subtracted from current article stock and a type 2 row records the stock read
		/// before that. Then ABGLEICH is cleared and STORNO set to today. Only HISException is
		/// caught.
		/// </summary>
		public bool rollbackSollIstAbgleich(string[] vStrFilialen)
		{
			try
			{
				if (m_WINVBUCH == null)
					m_WINVBUCH = new DBDatei("WINVBUCH");
				if (!m_WINVBUCH.isValid())
					m_WINVBUCH.OpenDatei("WINVBUCH");
				m_WINVBUCH.select("WINVBUID");

				using (AI_Artikel artikel = new AI_Artikel())
				{

					bool bMinusBestand = AI_Einstellungen.MinusBestand;
					int anzGr = AI_Einstellungen.MaxGroesse;
					int id = getId();

					string strId = string.Format("{0:D0" + m_WINVBUCH.GetFeldLen("INV_ID") + "}", id);

					foreach (string strFil in vStrFilialen)
					{
						m_WINVBUCH.HISSeek(strId + strFil);
						while (!m_WINVBUCH.eof())
						{
							if (m_WINVBUCH.GetInt("INV_ID") != id || m_WINVBUCH.GetStr("FILIALE") != strFil)
								break;
							if (m_WINVBUCH.GetInt("SATZTYP") == 0)
							{
								bool bNeuWrite = false;
								int[] iBestNeu = new int[anzGr];
								for (int j = 0; j < anzGr; j++)
								{
									iBestNeu[j] = m_WINVBUCH.GetInt(string.Format("BGR{0}", (j + 1)));
								}
								// The article number and timestamp are taken from the row after
								// the type 0 row, which holds the change.
								m_WINVBUCH.HISSkip();
								string strIArtNr = m_WINVBUCH.GetStr("IARTNR");
								string strTimeStamp = m_WINVBUCH.GetStr("TIMESTAMP");

								int[] iDiff = new int[anzGr];
								for (int j = 0; j < anzGr; j++)
								{
									iDiff[j] = m_WINVBUCH.GetInt(string.Format("BGR{0}", (j + 1)));
									if (iDiff[j] != 0)
									{
										// Without MinusBestand, a change that would take the
										// before-stock below zero is replaced by minus that stock,
										// so before 0 with change -2 becomes 0. Before 5 with
										// change +1 keeps +1, and subtracting it from stock 6
										// gives 5 again.
										if ((iBestNeu[j] + iDiff[j]) >= 0 || bMinusBestand)
											bNeuWrite = true;
										else
										{
											iDiff[j] = iBestNeu[j] * -1;
											bNeuWrite = true;
										}
									}
								}
								bool bLastWrite = true;
								// A type 2 row right after the pair means it was already reversed,
								// so nothing is written again.
								if (m_WINVBUCH.HISSkip() == DBCode.__r4success && m_WINVBUCH.GetInt("SATZTYP") == 2)
									bLastWrite = false;

								if (bLastWrite)
								{
									int[] iBest = null;
									// An article that cannot be loaded is logged with zero stock,
									// and no stock is changed.
									if (!artikel.loadWithIArtNr(strIArtNr))
									{
										iBest = new int[anzGr];
										for (int j = 0; j < anzGr; j++)
											iBest[j] = 0;
									}
									else
									{
										iBest = artikel.getBestAll(strFil);
										if (bNeuWrite)
										{
											int[] iNeuBest = new int[anzGr];
											for (int j = 0; j < anzGr; j++)
												iNeuBest[j] = iBest[j] - iDiff[j];
											artikel.setBestand(strFil, iNeuBest);
										}
									}
									schreibeWInvBuch("2", strFil, strIArtNr, strTimeStamp, iBest, m_WINVBUCH);
								}
							}
							m_WINVBUCH.HISSkip();
						}
						// new DateTime() equals MinValue, which macheSollIstAbgleich reads as not
						// matched, so the branch can be matched again.
						setAbgleichDatum(strFil, new DateTime());
						setStornoDatum(strFil, DateTime.Today);
					}
				}
			}
			catch (HISException)
			{
				return false;
			}
			return true;
		}


		/// <summary>
		/// Appends one WINVFIL row per filter branch with the run id and padded branch number,
		/// without checking for existing rows. Returns the last database code, which is the select
		/// result when the filter has no branches.
		/// </summary>
		protected int insertFilialen()
		{
			using (AI_FilterXt filter = getFilter(true))
			{
				int iRet = -1;
				if (m_WINVFIL == null)
					m_WINVFIL = new DBDatei("WINVFIL");
				if (!m_WINVFIL.isValid())
				{
					iRet = m_WINVFIL.OpenDatei("WINVFIL");
					if (iRet != DBCode.__r4success)
						return iRet;
				}
				iRet = m_WINVFIL.select("WINVFIL");
				if (iRet != DBCode.__r4success)
					return iRet;
				bool bAutoAZ = m_WINVFIL.SetAutoAZ(false);
				foreach (string strFil in filter.getFilialen())
				{
					iRet = m_WINVFIL.NeuAppend();
					if (iRet != DBCode.__r4success)
						break;
					string strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("ID") + "}";
					m_WINVFIL.Put("ID", string.Format(strFormat, getId()));
					strFormat = "{0:D0" + m_WINVFIL.GetFeldLen("FILIALE") + "}";
					m_WINVFIL.Put("FILIALE", string.Format(strFormat, Convert.ToInt32(strFil)));
					m_WINVFIL.SchreibeAZ();
					m_WINVFIL.unlock();
				}
				m_WINVFIL.SetAutoAZ(bAutoAZ);
				return iRet;
			}
		}

		/// <summary>
		/// Sums the received sizes of one article and branch from the start date through the day
		/// before the later date, reading the ART_EING index by article, branch and date. Rows
		/// without a STORNO date count, and when moving back, rows cancelled after the old date
		/// count too. The sum is added when the new date is later and subtracted when it is
		/// earlier.
		/// </summary>
		protected bool korrigiereUmWareneingang(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum,
			string strFil, string strIArtNr, int[] vKorrBest)
		{
			if (m_ART_EING == null)
				m_ART_EING = new DBDatei("ART_EING");
			if (!m_ART_EING.isValid())
				return false;
			if (dtAltesBestDatum == dtNeuesBestDatum)
				return true;

			m_ART_EING.select("ART_EING");

			DateTime dtStartDatum, dtEndDatum;
			if (dtAltesBestDatum < dtNeuesBestDatum)
			{
				dtStartDatum = dtAltesBestDatum;
				dtEndDatum = dtNeuesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}
			else
			{
				dtStartDatum = dtNeuesBestDatum;
				dtEndDatum = dtAltesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}
			bool bRet = true;

			string strE = string.Format("{0:D04}{1:D02}{2:D02}", dtStartDatum.Year, dtStartDatum.Month, dtStartDatum.Day);
			bool bBestandAendern = false;
			int[] iBest = new int[m_Einstellungen.getMaxGroesse()];
			for (int i = 0; i < iBest.Length; i++) iBest[i] = 0;
			m_ART_EING.HISSeek(strIArtNr + strFil + strE);
			while (!m_ART_EING.eof() && strIArtNr == m_ART_EING.GetStr("IARTNR") && strFil == m_ART_EING.GetStr("FILIALE"))
			{
				// The first row dated after the end date ends the walk.
				if (new DateTime(m_ART_EING.GetInt("JAHR"), m_ART_EING.GetInt("MONAT"), m_ART_EING.GetInt("TAG")) > dtEndDatum)
					break;
				DateTime dtStorno = m_ART_EING.GetDatum("STORNO");
				if (dtStorno == DateTime.MinValue || dtStorno == DateTime.MaxValue)
				{
					for (int i = 0; i < iBest.Length; i++)
						iBest[i] += m_ART_EING.GetInt("BGR" + (i + 1));
					bBestandAendern = true;
				}
				else if (dtNeuesBestDatum < dtAltesBestDatum && dtStorno > dtAltesBestDatum)
				{
					for (int i = 0; i < iBest.Length; i++)
						iBest[i] += m_ART_EING.GetInt("BGR" + (i + 1));
					bBestandAendern = true;
				}
				m_ART_EING.HISSkip();
			}
			if (bBestandAendern)
			{
				bool bAdd = dtAltesBestDatum < dtNeuesBestDatum;
				for (int i = 0; i < vKorrBest.Length; i++)
				{
					if (bAdd)
						vKorrBest[i] += iBest[i];
					else
						vKorrBest[i] -= iBest[i];
				}
			}
			return bRet;
		}

		/// <summary>
		/// Counts one piece per sales row and per return row in the range, in the size given by
		/// GROESSE. Sales are added when moving back and subtracted when moving forward; returns go
		/// the opposite way. A return belongs to RUECKFIL, or to FILIALE when RUECKFIL is blank.
		/// </summary>
		protected bool korrigiereUmVerkRckn(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum,
			string strFil, string strIArtNr, int[] vKorrBest)
		{
			if (dtAltesBestDatum == dtNeuesBestDatum)
				return true;

			if (m_VERKAUF == null)
				m_VERKAUF = new DBDatei("VERKAUF");
			if (m_RCKNAHME == null)
				m_RCKNAHME = new DBDatei("RCKNAHME");
			if (!m_VERKAUF.isValid() || !m_RCKNAHME.isValid())
				return false;

			m_VERKAUF.select("VERKIDAT");
			m_RCKNAHME.select("RCKIDAT");

			DateTime dtStartDatum, dtEndDatum;
			if (dtAltesBestDatum < dtNeuesBestDatum)
			{
				dtStartDatum = dtAltesBestDatum;
				dtEndDatum = dtNeuesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}
			else
			{
				dtStartDatum = dtNeuesBestDatum;
				dtEndDatum = dtAltesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}

			string strE = string.Format("{0:D04}{1:D02}{2:D02}", dtStartDatum.Year, dtStartDatum.Month, dtStartDatum.Day);
			int iMaxGroesse = m_Einstellungen.getMaxGroesse();

			bool bAdd = dtAltesBestDatum > dtNeuesBestDatum;
			// The sales index is keyed by article and date; the branch is filtered inside the
			// loop.
			m_VERKAUF.HISSeek(strIArtNr + strE);
			while (!m_VERKAUF.eof())
			{
				if (m_VERKAUF.GetStr("IARTNR") != strIArtNr || new DateTime(m_VERKAUF.GetInt("JAHR"), m_VERKAUF.GetInt("MONAT"), m_VERKAUF.GetInt("TAG")) > dtEndDatum)
					break;
				if (strFil == m_VERKAUF.GetStr("FILIALE"))
				{
					if (bAdd)
						vKorrBest[m_VERKAUF.GetInt("GROESSE") - 1]++;
					else
						vKorrBest[m_VERKAUF.GetInt("GROESSE") - 1]--;
				}
				m_VERKAUF.HISSkip();
			}

			bAdd = dtAltesBestDatum < dtNeuesBestDatum;
			m_RCKNAHME.HISSeek(strIArtNr + strE);
			while (!m_RCKNAHME.eof())
			{
				if (m_RCKNAHME.GetStr("IARTNR") != strIArtNr || new DateTime(m_RCKNAHME.GetInt("JAHR"), m_RCKNAHME.GetInt("MONAT"), m_RCKNAHME.GetInt("TAG")) > dtEndDatum)
					break;
				string strR = m_RCKNAHME.GetTrim("RUECKFIL");
				if (strR == string.Empty)
					strR = m_RCKNAHME.GetTrim("FILIALE");
				if (strFil == strR)
				{
					if (bAdd)
						vKorrBest[m_RCKNAHME.GetInt("GROESSE") - 1]++;
					else
						vKorrBest[m_RCKNAHME.GetInt("GROESSE") - 1]--;
				}
				m_RCKNAHME.HISSkip();
			}

			return true;
		}

		/// <summary>
		/// Reads stock-correction rows of one article and branch in the range. An ART 1 row
		/// directly followed by an ART 2 row contributes the difference of their BEGR sizes, ART 2
		/// minus ART 1, and the inner skip consumes the ART 2 row. ART 3 rows add their sizes, but
		/// only when moving back. ART 1 {4,2} with ART 2 {3,2} gives {-1,0}; moving back subtracts
		/// it, giving +1 in size 1.
		/// </summary>
		protected bool korrigiereUmBestKorr(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum, string strFil,
			string strIArtNr, int[] vKorrBest)
		{
			if (dtAltesBestDatum == dtNeuesBestDatum)
				return true;

			if (m_BKORRPRT == null)
				m_BKORRPRT = new DBDatei("BKORRPRT");
			if (!m_BKORRPRT.isValid())
				return false;

			m_BKORRPRT.select("BKORRPRT");

			DateTime dtStartDatum, dtEndDatum;
			if (dtAltesBestDatum < dtNeuesBestDatum)
			{
				dtStartDatum = dtAltesBestDatum;
				dtEndDatum = dtNeuesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}
			else
			{
				dtStartDatum = dtNeuesBestDatum;
				dtEndDatum = dtAltesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}

			string strE = string.Format("{0:D04}{1:D02}{2:D02}", dtStartDatum.Year, dtStartDatum.Month, dtStartDatum.Day);
			int iMaxGroesse = m_Einstellungen.getMaxGroesse();

			bool bAdd = dtAltesBestDatum < dtNeuesBestDatum;
			m_BKORRPRT.HISSeek(strIArtNr + strFil + strE);
			while (!m_BKORRPRT.eof() && strIArtNr == m_BKORRPRT.GetStr("IARTNR") && strFil == m_BKORRPRT.GetStr("FILIALE"))
			{
				if (m_BKORRPRT.GetDatum("DATUM") > dtEndDatum)
					break;
				int art = m_BKORRPRT.GetInt("ART");
				if (art == 1)
				{
					int[] iDiff = new int[iMaxGroesse];
					for (int i = 0; i < iDiff.Length; i++)
						iDiff[i] = m_BKORRPRT.GetInt("BEGR" + (i + 1));
					m_BKORRPRT.HISSkip();
					if (!m_BKORRPRT.eof() && strIArtNr == m_BKORRPRT.GetStr("IARTNR") && strFil == m_BKORRPRT.GetStr("FILIALE"))
					{
						if (m_BKORRPRT.GetInt("ART") == 2)
						{
							for (int i = 0; i < vKorrBest.Length; i++)
							{
								if (bAdd)
									vKorrBest[i] += m_BKORRPRT.GetInt("BEGR" + (i + 1)) - iDiff[i];
								else
									vKorrBest[i] -= m_BKORRPRT.GetInt("BEGR" + (i + 1)) - iDiff[i];
							}
						}
					}
				}
				else if (art == 2)
				{
					// Fehlexportierte Korrekturbuchungen, werden nicht mehr im PC berücksichtigt
				}
				else if (art == 3)
				{
					for (int i = 0; i < vKorrBest.Length; i++)
					{
						if (dtNeuesBestDatum < dtAltesBestDatum)
							vKorrBest[i] += m_BKORRPRT.GetInt("BEGR" + (i + 1));
					}
				}
				m_BKORRPRT.HISSkip();
			}
			return true;
		}

		/// <summary>
		/// Corrects for transfers in the range. When getWindowsUml is true, it reads WV_POS by
		/// article and ERLEDIGT date and counts MENGE_IST of positions whose head is not
		/// ArtWarenein. Pieces into the branch (ANFIL) are added when moving forward and subtracted
		/// when moving back; pieces out (VONFIL) go the other way. Otherwise it reads UMLAGER, then
		/// either UMBARLIS with UMBAR or UM_LIST, depending on getAnfBar.
		/// </summary>
		protected bool korrigiereUmWV(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum, string strFil,
			string strIArtNr, int[] vKorrBest)
		{
			if (dtAltesBestDatum == dtNeuesBestDatum)
				return true;

			DateTime dtStartDatum, dtEndDatum;
			if (dtAltesBestDatum < dtNeuesBestDatum)
			{
				dtStartDatum = dtAltesBestDatum;
				dtEndDatum = dtNeuesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}
			else
			{
				dtStartDatum = dtNeuesBestDatum;
				dtEndDatum = dtAltesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}

			int iMaxGroesse = m_Einstellungen.getMaxGroesse();
			string strE = string.Format("{0:D04}{1:D02}{2:D02}", dtStartDatum.Year, dtStartDatum.Month, dtStartDatum.Day);

			bool bAdd = dtAltesBestDatum < dtNeuesBestDatum;
			if (m_Einstellungen.getWindowsUml())
			{
				if (m_WV_KOPF == null)
					m_WV_KOPF = new DBDatei("WV_KOPF");
				if (m_WV_POS == null)
					m_WV_POS = new DBDatei("WV_POS");
				if (!m_WV_KOPF.isValid() || !m_WV_POS.isValid())
					return false;

				m_WV_KOPF.select("WV_KOPF");
				m_WV_POS.select("WV_PDAT");

				int[] iAenderung = new int[iMaxGroesse];
				for (int i = 0; i < iMaxGroesse; i++) iAenderung[i] = 0;
				m_WV_POS.HISSeek(strIArtNr + strE);
				while (!m_WV_POS.eof() && ((m_WV_POS.GetStr("IARTNR") == strIArtNr)))
				{
					if (m_WV_POS.GetDatum("ERLEDIGT") > dtEndDatum)
						break;
					int iRefs = m_WV_POS.GetInt("MENGE_IST");
					// The head is sought by article and VERSCHI_NR; only positions with a positive
					// MENGE_IST count.
					if (iRefs > 0 && m_WV_KOPF.HISSeek(strIArtNr + m_WV_POS.GetStr("VERSCHI_NR")) == DBCode.__r4success
							&& m_WV_KOPF.GetStr("ART") != AI_Umlager.ArtWarenein)
					{
						if (m_WV_KOPF.GetStr("ANFIL") == strFil)
						{
							if (bAdd)
								vKorrBest[m_WV_POS.GetInt("GROESSE") - 1] += iRefs;
							else
								vKorrBest[m_WV_POS.GetInt("GROESSE") - 1] -= iRefs;
						}
						else if (m_WV_KOPF.GetStr("VONFIL") == strFil)
						{
							if (!bAdd)
								vKorrBest[m_WV_POS.GetInt("GROESSE") - 1] += iRefs;
							else
								vKorrBest[m_WV_POS.GetInt("GROESSE") - 1] -= iRefs;
						}
					}
					m_WV_POS.HISSkip();
				}
			}
			else
			{
				if (m_UMLAGER == null)
					m_UMLAGER = new DBDatei("UMLAGER");
				if (m_UMLAGER.isValid())
				{
					m_UMLAGER.select("UMLAGER");
					m_UMLAGER.HISSeek(strIArtNr + strE);
					while (!m_UMLAGER.eof()
						&& m_UMLAGER.GetStr("IARTNR") == strIArtNr )
					{
						if (m_UMLAGER.GetBool("EINGANG"))
						{
							int wEin = m_UMLAGER.GetInt("W_EINGANG");
							// W_EINGANG 0 counts only rows into this branch (NACHFIL). W_EINGANG 3
							// counts rows into it one way and rows out of it the other way. Other
							// values are ignored.
							if (wEin == 0 && strFil == m_UMLAGER.GetStr("NACHFIL"))
							{
								DateTime dat = m_UMLAGER.GetDatum("DATUM");
								if (dat >= dtStartDatum && dat <= dtEndDatum)
								{
									for (int i = 0; i < vKorrBest.Length; i++)
									{
										if (bAdd)
											vKorrBest[i] += m_UMLAGER.GetInt("GR" + (i + 1));
										else
											vKorrBest[i] -= m_UMLAGER.GetInt("GR" + (i + 1));
									}
								}
							}
							else if (wEin == 3)
							{
								DateTime dat = m_UMLAGER.GetDatum("DATUM");
								if (dat >= dtStartDatum && dat <= dtEndDatum)
								{
									if (m_UMLAGER.GetStr("NACHFIL") == strFil)
									{
										for (int i = 0; i < vKorrBest.Length; i++)
										{
											if (bAdd)
												vKorrBest[i] += m_UMLAGER.GetInt("GR" + (i + 1));
											else
												vKorrBest[i] -= m_UMLAGER.GetInt("GR" + (i + 1));
										}
									}
									else if (m_UMLAGER.GetStr("VONFIL") == strFil)
									{
										for (int i = 0; i < vKorrBest.Length; i++)
										{
											if (!bAdd)
												vKorrBest[i] += m_UMLAGER.GetInt("GR" + (i + 1));
											else
												vKorrBest[i] -= m_UMLAGER.GetInt("GR" + (i + 1));
										}
									}
								}
							}
						}
						m_UMLAGER.HISSkip();
					}
				}

				if (m_Einstellungen.getAnfBar())
				{
					if (m_UMBARLIS == null)
						m_UMBARLIS = new DBDatei("UMBARLIS");
					if (m_UMBAR == null)
						m_UMBAR = new DBDatei("UMBAR");
					if (m_UMBARLIS.isValid() && m_UMBAR.isValid())
					{
						m_UMBARLIS.select("UMBARIAB");
						m_UMBAR.select("UMBARKNR");

						m_UMBARLIS.HISSeek(strIArtNr + strFil);
						while (!m_UMBARLIS.eof()
							&& strIArtNr == m_UMBARLIS.GetStr("IARTNR")
							&& strFil == m_UMBARLIS.GetStr("VONFIL"))
						{
							if (m_UMBARLIS.GetInt("STATUS") >= 3 && m_UMBARLIS.GetBool("VERSCHOBEN")
								&& !m_UMBARLIS.GetBool("GESTRICHEN"))
							{
								DateTime dat = m_UMBARLIS.GetDatum("BESTAETIGT");
								if (dat >= dtStartDatum && dat <= dtEndDatum)
								{
									// The inner Format builds a right-aligned width spec from the
									// KONTROLLNR field width: width 6 gives "{0,6}", so 123
									// becomes "   123", padded with spaces, not zeros.
									string strK = string.Format(string.Format("{{0,{0}}}", m_UMBAR.GetFeldLen("KONTROLLNR")), m_UMBARLIS.GetInt("KONTROLLNR"));
									if (m_UMBAR.HISHartSeek(strK) == DBCode.__r4success)
									{
										for (int i = 0; i < vKorrBest.Length; i++)
										{
											// Each list entry stands for a single piece of size
											// GROESSEIND, so only that size slot is changed.
											if (i != m_UMBARLIS.GetInt("GROESSEIND") - 1)
												continue;
											// The VONFIL walk here and the ANFIL walk below change
											// the slot in the same direction.
											if (!bAdd)
												vKorrBest[m_UMBARLIS.GetInt("GROESSEIND") - 1] += 1;
											else
												vKorrBest[m_UMBARLIS.GetInt("GROESSEIND") - 1] -= 1;
										}
									}
								}
							}
							m_UMBARLIS.HISSkip();
						}

						// Second walk, on the UMBARIAN index, over entries whose ANFIL is this
						// branch.
						m_UMBARLIS.select("UMBARIAN");
						m_UMBARLIS.HISSeek(strIArtNr + strFil);
						while (!m_UMBARLIS.eof()
							&& strIArtNr == m_UMBARLIS.GetStr("IARTNR")
							&& strFil == m_UMBARLIS.GetStr("ANFIL"))
						{
							if (m_UMBARLIS.GetInt("STATUS") >= 3 && m_UMBARLIS.GetBool("VERSCHOBEN")
								&& !m_UMBARLIS.GetBool("GESTRICHEN"))
							{
								DateTime dat = m_UMBARLIS.GetDatum("BESTAETIGT");
								if (dat >= dtStartDatum && dat <= dtEndDatum)
								{
									string strK = string.Format(string.Format("{{0,{0}}}", m_UMBAR.GetFeldLen("KONTROLLNR")), m_UMBARLIS.GetInt("KONTROLLNR"));
									if (m_UMBAR.HISHartSeek(strK) == DBCode.__r4success)
									{
										for (int i = 0; i < vKorrBest.Length; i++)
										{
											if (i != m_UMBARLIS.GetInt("GROESSEIND") - 1)
												continue;
											if (!bAdd)
												vKorrBest[m_UMBARLIS.GetInt("GROESSEIND") - 1] += 1;
											else
												vKorrBest[m_UMBARLIS.GetInt("GROESSEIND") - 1] -= 1;
										}
									}
								}
							}
							m_UMBARLIS.HISSkip();
						}
					}
				}
				else
				{
					if (m_UM_LIST == null)
						m_UM_LIST = new DBDatei("UM_LIST");
					if (m_UM_LIST.isValid())
					{
						m_UM_LIST.select("UM_LIST");
						m_UM_LIST.HISSeek(strIArtNr);
						while (!m_UM_LIST.eof() && m_UM_LIST.GetStr("IARTNR") == strIArtNr )
						{
							// Only confirmed, undeleted entries with a positive ANZ_ZW count.
							// ANZAHL pieces go into the slot given by GROESSE.
							if (m_UM_LIST.GetInt("ANZ_ZW") > 0 && !m_UM_LIST.GetBool("GELOESCHT") && m_UM_LIST.GetBool("BESTAETIGT"))
							{
								DateTime dat = m_UM_LIST.GetDatum("DATUM");
								if (dat >= dtStartDatum && dat <= dtEndDatum)
								{
									if (strFil == m_UM_LIST.GetStr("NACHFIL"))
									{
										if (bAdd)
											vKorrBest[m_UM_LIST.GetInt("GROESSE") - 1] += m_UM_LIST.GetInt("ANZAHL");
										else
											vKorrBest[m_UM_LIST.GetInt("GROESSE") - 1] -= m_UM_LIST.GetInt("ANZAHL");
									}
									else if (strFil == m_UM_LIST.GetStr("VONFIL"))
									{
										if (!bAdd)
											vKorrBest[m_UM_LIST.GetInt("GROESSE") - 1] += m_UM_LIST.GetInt("ANZAHL");
										else
											vKorrBest[m_UM_LIST.GetInt("GROESSE") - 1] -= m_UM_LIST.GetInt("ANZAHL");
									}
								}
							}
							m_UM_LIST.HISSkip();
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// Corrects for complaint rows of the article with BESTANDMIN set and ERFDAT up to the end
		/// date. Three cases change stock. Recorded before the range and done (STATUS 3 or more)
		/// within it adds when the new date is later. Recorded within the range and still open, or
		/// done after it, adds when the new date is earlier. A complaint both recorded and done
		/// within the range changes nothing.
		/// </summary>
		protected bool korrigiereUmRekl(DateTime dtAltesBestDatum, DateTime dtNeuesBestDatum, string strFil,
			string strIArtNr, int[] vKorrBest)
		{
			if (dtAltesBestDatum == dtNeuesBestDatum)
				return true;

			if (m_RV_REKLA == null)
				m_RV_REKLA = new DBDatei("RV_REKLA");
			if (m_RV_FIL == null)
				m_RV_FIL = new DBDatei("RV_FIL");
			if (!m_RV_REKLA.isValid() || !m_RV_FIL.isValid())
				return false;

			m_RV_REKLA.select("RV_ARTIK");
			m_RV_FIL.select("RV_FIL");

			DateTime dtStartDatum, dtEndDatum;
			if (dtAltesBestDatum < dtNeuesBestDatum)
			{
				dtStartDatum = dtAltesBestDatum;
				dtEndDatum = dtNeuesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}
			else
			{
				dtStartDatum = dtNeuesBestDatum;
				dtEndDatum = dtAltesBestDatum.Subtract(new TimeSpan(24, 0, 0));
			}

			int iMaxGroesse = m_Einstellungen.getMaxGroesse();

			m_RV_REKLA.HISSeek(strIArtNr);
			while (!m_RV_REKLA.eof() && m_RV_REKLA.GetStr("IARTNR") == strIArtNr)
			{
				// ist der Umbuchungsreferenzsatz BESTANDMIN gesetzt ?
				if (m_RV_REKLA.GetBool("BESTANDMIN"))
				{
					// ist für die Reklamation ein Umbuchungsreferenzsatz vorhanden,
					// der vor dem Stichtag erstellt wurde?
					DateTime dtErferfassung = m_RV_REKLA.GetDatum("ERFDAT");
					if (dtErferfassung <= dtEndDatum)
					{
						if (dtErferfassung < dtStartDatum)
						{
							// nur bei erledigten Reklamationen
							if (m_RV_REKLA.GetInt("STATUS") >= 3)
							{
								// ist die Reklamation nach dem neuen Stichtag erledigt worden?
								// dann danach sortieren als wär's von gestern
								DateTime dtErledigt = m_RV_REKLA.GetDatum("ERLED_DAT");
								if (dtErledigt >= dtStartDatum && dtErledigt <= dtEndDatum)
								{
									bool bAdd = dtAltesBestDatum < dtNeuesBestDatum;
									// A blank UML_FIL takes only this branch's RV_FIL row, and a
									// UML_FIL equal to this branch takes every RV_FIL row of the
									// complaint. Any other value contributes nothing.
									string strBild = m_RV_REKLA.GetTrim("UML_FIL");
									// immer auf die Reklafiliale
									if (strBild == string.Empty)
									{
										string strNr = m_RV_REKLA.GetStr("REKLAM_NR");
										if (m_RV_FIL.HISSeek(strNr + strFil) == DBCode.__r4success)
										{
											for (int i = 0; i < vKorrBest.Length; i++)
											{
												if (bAdd)
													vKorrBest[i] += m_RV_FIL.GetInt("GR" + (i + 1));
												else
													vKorrBest[i] -= m_RV_FIL.GetInt("GR" + (i + 1));
											}
										}
									}
									// auf Filiale
									else if (strBild == strFil)
									{
										string strNr = m_RV_REKLA.GetStr("REKLAM_NR");
										m_RV_FIL.HISSeek(strNr);
										while (!m_RV_FIL.eof())
										{
											if (strNr != m_RV_FIL.GetStr("REKLAM_NR"))
												break;
											for (int i = 0; i < vKorrBest.Length; i++)
											{
												if (bAdd)
													vKorrBest[i] += m_RV_FIL.GetInt("GR" + (i + 1));
												else
													vKorrBest[i] -= m_RV_FIL.GetInt("GR" + (i + 1));
											}
											m_RV_FIL.HISSkip();
										}
									}
								}
							}
						}

						// ist zum Stichtag erledigt
						else if (m_RV_REKLA.GetInt("STATUS") < 3)
						{
							bool bAdd = dtAltesBestDatum > dtNeuesBestDatum;
							string strBild = m_RV_REKLA.GetTrim("UML_FIL");
							// immer auf die Reklafiliale
							if (strBild == string.Empty)
							{
								string strNr = m_RV_REKLA.GetStr("REKLAM_NR");
								if (m_RV_FIL.HISSeek(strNr + strFil) == DBCode.__r4success)
								{
									for (int i = 0; i < vKorrBest.Length; i++)
									{
										if (bAdd)
											vKorrBest[i] += m_RV_FIL.GetInt("GR" + (i + 1));
										else
											vKorrBest[i] -= m_RV_FIL.GetInt("GR" + (i + 1));
									}
								}
							}
							// auf Filiale
							else if (strBild == strFil)
							{
								string strNr = m_RV_REKLA.GetStr("REKLAM_NR");
								m_RV_FIL.HISSeek(strNr);
								while (!m_RV_FIL.eof())
								{
									if (strNr != m_RV_FIL.GetStr("REKLAM_NR"))
										break;
									for (int i = 0; i < vKorrBest.Length; i++)
									{
										if (bAdd)
											vKorrBest[i] += m_RV_FIL.GetInt("GR" + (i + 1));
										else
											vKorrBest[i] -= m_RV_FIL.GetInt("GR" + (i + 1));
									}
									m_RV_FIL.HISSkip();
								}
							}
						}
						// ist zum Stichtag noch offen --> später erledigt
						else if (m_RV_REKLA.GetDatum("ERLED_DAT") > dtEndDatum)
						{
							bool bAdd = dtAltesBestDatum > dtNeuesBestDatum;
							string strBild = m_RV_REKLA.GetTrim("UML_FIL");
							// immer auf die Reklafiliale
							if (strBild == string.Empty)
							{
								string strNr = m_RV_REKLA.GetStr("REKLAM_NR");
								if (m_RV_FIL.HISSeek(strNr + strFil) == DBCode.__r4success)
								{
									for (int i = 0; i < vKorrBest.Length; i++)
									{
										if (bAdd)
											vKorrBest[i] += m_RV_FIL.GetInt("GR" + (i + 1));
										else
											vKorrBest[i] -= m_RV_FIL.GetInt("GR" + (i + 1));
									}
								}
							}
							// auf Filiale
							else if (strBild == strFil)
							{
								string strNr = m_RV_REKLA.GetStr("REKLAM_NR");
								m_RV_FIL.HISSeek(strNr);
								while (!m_RV_FIL.eof())
								{
									if (strNr != m_RV_FIL.GetStr("REKLAM_NR"))
										break;
									for (int i = 0; i < vKorrBest.Length; i++)
									{
										if (bAdd)
											vKorrBest[i] += m_RV_FIL.GetInt("GR" + (i + 1));
										else
											vKorrBest[i] -= m_RV_FIL.GetInt("GR" + (i + 1));
									}
									m_RV_FIL.HISSkip();
								}
							}
						}
					}

				}
				m_RV_REKLA.HISSkip();
			}
			return true;
		}

		/// <summary>
		/// Adds a correction to the saved target row of one article and branch, creating the row
		/// when missing. Each non-zero correction is added to its size: a positive result is
		/// stored, zero is blanked, and a negative result is stored only with getMinusBestand and
		/// blanked otherwise. Current 2 with -3 gives -1, which is blanked by default.
		/// </summary>
		protected bool korrigiereBestandSatz(DBDatei WINVSICH, string strIArtNr, string strFil, int[] vBest)
		{
			// The nested Format turns the ID width into a spec; width 6 gives "{0:D06}".
			string id = string.Format(string.Format("{{0:D0{0}}}", WINVSICH.GetFeldLen("ID")), getId());
			if (WINVSICH.HISSeek(id + strIArtNr + strFil) != DBCode.__r4success)
			{
				if (WINVSICH.NeuAppend() != DBCode.__r4success) // Bestand neu anlegen
					return false;
				WINVSICH.Put("ID", id);
				WINVSICH.Put("IARTNR", strIArtNr);
				WINVSICH.Put("FILIALE", strFil);
			}
			else  // Bestandssatz gefunden
			{
				if (!WINVSICH.HISLock())
					return false;
			}

			bool bNegBest = m_Einstellungen.getMinusBestand();

			for (int j = 0; j < vBest.Length; j++)
			{
				if (vBest[j] != 0)
				{
					string strGr = "BGR" + (j + 1);
					int iBest = WINVSICH.GetInt(strGr) + vBest[j];
					if (iBest > 0)
						WINVSICH.Put(strGr, iBest);
					else if (iBest < 0)
					{
						if (bNegBest)
							WINVSICH.Put(strGr, iBest);
						else
							WINVSICH.Put(strGr, "");
					}
					else
						WINVSICH.Put(strGr, "");
				}
			}
			WINVSICH.SchreibeAZ();
			WINVSICH.unlock();
			return true;
		}

		#endregion // Internals

		#endregion // Methoden
	}
}
