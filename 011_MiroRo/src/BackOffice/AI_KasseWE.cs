/*
 * Represents one record of the WEIMPKAS table, a goods-receipt line imported from a till, as an
 * object with cached fields, and books that line into stock. Constructors and load find a record
 * by ID through seekIt, which opens the table on first use and positions it on the WEIMPKID index.
 * Each getter returns its cached value unless a refresh is requested, and otherwise re-reads the
 * table's current record. insert draws a new ID from a counter via getNextID and writes all
 * columns, and loesche removes a record. buchen locks the record, runs a fixed chain of checks,
 * gathers matching sibling lines, passes the summed per-size quantities to the goods-receipt
 * module and writes the outcome back. Error numbers are held negated in memory but stored as
 * absolute values, and FehlerCodeToString turns them into localized texts.
 */
using System;
using System.Collections.Generic;

using TaldeVik;

using MiroRo.Artikel;
using MiroRo.Basisdaten;
using MiroRo.Misc;
using MiroRo.Wareneingang;

namespace MiroRo.BackOffice
{
	/// <summary>
	/// Holds the columns of one WEIMPKAS record in m_ fields, and one table handle that carries the
	/// current record position and any record lock between calls.
	/// </summary>
	public class AI_KasseWE : AI_Modell
	{
		/// <summary>
		/// Key used for seeks on the WEIMPKID index. reset sets it to null, while loesche and
		/// insert set it to string.Empty; seekIt rejects only the empty string.
		/// </summary>
		protected string m_strID;
		protected string m_strKasse;
		protected string m_strNummer;
		protected string m_strLaufNummer;
		protected string m_strIArtNr;
		protected string m_strArtikelNr;
		protected string m_strFiliale;
		/// <summary>
		/// Size index of the line. buchen uses it as a 1-based slot in its per-size quantity array,
		/// so size 1 goes to slot 0.
		/// </summary>
		protected Int32 m_iGroesseInGG;
		protected string m_strGroessentext;
		protected Int32 m_iMenge;
		protected Int32 m_iMengeSoll;
		protected string m_strDatum;
		protected string m_strZeit;
		protected string m_strBarcode;
		protected string m_strLieferscheinNr;
		protected string m_strPaketCode;
		protected string m_strAuftragsNr;
		protected string m_strAuftragsNrKunde;
		protected string m_strImportID;
		protected string m_strPersonalNr;
		/// <summary>
		/// Number of booking attempts stored in ANZ_BUCH. buchen compares it with WE_FehlerBuchen
		/// and, when asked to, raises it on every outcome it writes.
		/// </summary>
		protected Int32 m_iAnzahlBuchungen;
		protected bool m_bIstGebucht;
		/// <summary>
		/// Error number kept negative in memory: load negates the stored FEHLER column, and every
		/// write to the table stores Math.Abs of this value.
		/// </summary>
		protected Int32 m_iFehler;
		protected Int32 m_iFehlerDetail;

		/// <summary>
		/// Handle for the WEIMPKAS table. seekIt or insert create and open it lazily, and buchen
		/// relies on it still pointing at this record with the record locked.
		/// </summary>
		protected DBDatei m_WEIMPKAS;
		protected AI_Einstellungen m_Einstellungen;
		/// <summary>
		/// Filled by Misc.getArtikelGroesse for this record during buchen. Its size range
		/// GrVon..GrBis is the range that sibling lines are checked against.
		/// </summary>
		protected AI_Artikel m_Artikel;
		/// <summary>
		/// Scratch article for resolving sibling lines in the Salamander path, so m_Artikel keeps
		/// this record's article and range.
		/// </summary>
		protected AI_Artikel m_ArtikelTest;

		/// <summary>
		/// Static and shared by every instance. The default constructor creates it with an empty
		/// INI name if loadSettings has not run first; later loadSettings calls only re-read it.
		/// </summary>
		protected static AI_BackOfficeSettings m_BackofficeToolSettings;

		/// <summary>
		/// reset runs before the helper objects are created, so base state and every field start
		/// cleared and any open table handle is closed.
		/// </summary>
		public AI_KasseWE(
		) : base()
		{
			reset();
			m_Einstellungen = new AI_Einstellungen();
			m_Artikel = new AI_Artikel();
			m_ArtikelTest = new AI_Artikel();
			if (m_BackofficeToolSettings == null)
			{
				m_BackofficeToolSettings = new AI_BackOfficeSettings("");
			}
		}

		/// <summary>
		/// Builds the object and loads the record with the given ID. The object stays
		/// non-persistent when the seek fails.
		/// </summary>
		public AI_KasseWE(string strID)
			: this()
		{
			if (load(strID)) m_bIstPersistent = true;
		}

		/// <summary>
		/// Fills the cached fields only. Nothing is written to the table, and m_bIstPersistent
		/// stays false from reset, so the getters serve these values without seeking.
		/// </summary>
		public AI_KasseWE(
			string strKasse,
			string strNummer,
			string strLaufNummer,
			string strIArtNr,
			string strArtikelNr,
			string strFiliale,
			Int32 iGroesseInGG,
			string strGroessentext,
			Int32 iMenge,
			Int32 iMengeSoll,
			string strDatum,
			string strZeit,
			string strBarcode,
			string strLieferscheinNr,
			string strPaketCode,
			string strAuftragsNr,
			string strAuftragsNrKunde,
			string strImportID,
			string strPersonalNr)
			: this()
		{
			m_strKasse = strKasse;
			m_strNummer = strNummer;
			m_strLaufNummer = strLaufNummer;
			m_strIArtNr = strIArtNr;
			m_strArtikelNr = strArtikelNr;
			m_strFiliale = strFiliale;
			m_iGroesseInGG = iGroesseInGG;
			m_strGroessentext = strGroessentext;
			m_iMenge = iMenge;
			m_iMengeSoll = iMengeSoll;
			m_strDatum = strDatum;
			m_strZeit = strZeit;
			m_strBarcode = strBarcode;
			m_strLieferscheinNr = strLieferscheinNr;
			m_strPaketCode = strPaketCode;
			m_strAuftragsNr = strAuftragsNr;
			m_strAuftragsNrKunde = strAuftragsNrKunde;
			m_strImportID = strImportID;
			m_strPersonalNr = strPersonalNr;
		}

		/// <summary>
		/// Brings the object back to the state of a new instance: base init, cleared fields, and a
		/// closed table. The handle object itself is kept so it can be reopened later.
		/// </summary>
		public void reset()
		{
			base.init();
			initMembers();
			closeDateien();
		}

		/// <summary>
		/// Sets strings to null and numbers to 0. The getters treat these values as "not cached",
		/// except the Gebucht flag, which has no unset state.
		/// </summary>
		private void initMembers()
		{
			m_strID = null;
			m_strKasse = null;
			m_strNummer = null;
			m_strLaufNummer = null;
			m_strIArtNr = null;
			m_strArtikelNr = null;
			m_strFiliale = null;
			m_iGroesseInGG = 0;
			m_strGroessentext = null;
			m_iMenge = 0;
			m_iMengeSoll = 0;
			m_strDatum = null;
			m_strZeit = null;
			m_strBarcode = null;
			m_strLieferscheinNr = null;
			m_strPaketCode = null;
			m_strAuftragsNr = null;
			m_strAuftragsNrKunde = null;
			m_strImportID = null;
			m_strPersonalNr = null;
			m_iAnzahlBuchungen = 0;
			m_bIstGebucht = false;
			m_iFehler = 0;
			m_iFehlerDetail = 0;
			m_bIstPersistent = false;
		}

		/// <summary>
		/// Finalizer path: calls Dispose(false), which only marks the object disposed and leaves
		/// the managed handles alone.
		/// </summary>
		~AI_KasseWE()
		{
			Dispose(false);
		}

		/// <summary>
		/// With disposing true it closes the table first and then disposes the table handle, the
		/// settings helper and both article objects. m_bDisposed makes repeated calls do nothing.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!m_bDisposed)
			{
				if (disposing)
				{
					closeDateien();

					if (m_WEIMPKAS != null) m_WEIMPKAS.Dispose();
					if (m_Einstellungen != null) m_Einstellungen.Dispose();
					if (m_Artikel != null) m_Artikel.Dispose();
					if (m_ArtikelTest != null) m_ArtikelTest.Dispose();
				}
				m_bDisposed = true;
			}
		}

		/// <summary>
		/// Closes the table only when the handle exists and is open, so calling it on a fresh or
		/// already-closed object has no effect.
		/// </summary>
		public override void closeDateien()
		{
			if ((m_WEIMPKAS != null) && (m_WEIMPKAS.isValid())) m_WEIMPKAS.close();
		}

		/// <summary>
		/// On the first call it creates the shared settings from IniDatei and reads them. Later
		/// calls hand the file name and the force flag to leseINI. The return value is the result
		/// of the read.
		/// </summary>
		public static bool loadSettings(string IniDatei, bool bForceReloadSetting = false)
		{
			if (m_BackofficeToolSettings == null)
			{
				m_BackofficeToolSettings = new AI_BackOfficeSettings(IniDatei);
				return m_BackofficeToolSettings.leseINI();
			}
			return m_BackofficeToolSettings.leseINI(IniDatei, bForceReloadSetting);
		}

		/// <summary>
		/// Returns DBCode.__r4success when positioned, -1 for an empty ID or an unusable handle, or
		/// the table's own code. It seeks only when it has just opened the table or bForceIt is
		/// set; otherwise it assumes the handle still sits on this record.
		/// </summary>
		protected Int32 seekIt(bool bForceIt)
		{
			bool bOpen = false;
			Int32 ret = DBCode.__r4success;

			// Only string.Empty is rejected here; a null ID goes on to the seek.
			if (m_strID == string.Empty) return -1;
			if (m_WEIMPKAS == null) m_WEIMPKAS = new DBDatei();
			if (!m_WEIMPKAS.isValid())
			{
				ret = m_WEIMPKAS.OpenDatei("WEIMPKAS");
				if (ret == DBCode.__r4success)
				{
					bOpen = true;
				}
				else return ret;
			}
			if (!m_WEIMPKAS.isValid()) return -1;
			// Without a force flag, an already-open table is not repositioned. A getter called
			// with bRefresh false after a cache miss therefore reads whatever record is current.
			if (bOpen || bForceIt)
			{
				ret = m_WEIMPKAS.select("WEIMPKID");
				if (ret != DBCode.__r4success) return ret;
				ret = m_WEIMPKAS.HISHartSeek(m_strID);
			}
			return ret;
		}

		/// <summary>
		/// Clears the cached fields first unless m_strID is exactly empty and the object is not
		/// persistent. It then force-seeks the ID and copies every column. The return value tells
		/// whether the record was found.
		/// </summary>
		public bool load(string strID)
		{
			if (istPersistent(false) || (m_strID != string.Empty)) initMembers();

			m_strID = strID;
			if (seekIt(true) == DBCode.__r4success)
			{
				m_bIstPersistent = true;
				m_strKasse = m_WEIMPKAS.GetStr("KASSE");
				m_strNummer = m_WEIMPKAS.GetTrim("NUMMER");
				m_strLaufNummer = m_WEIMPKAS.GetStr("LAUFNR");
				m_strIArtNr = m_WEIMPKAS.GetTrim("IARTNR");
				m_strArtikelNr = m_WEIMPKAS.GetTrim("ARTIKELNR");
				m_strFiliale = m_WEIMPKAS.GetStr("FILIALE");
				m_iGroesseInGG = m_WEIMPKAS.GetInt("GROESSE");
				m_strGroessentext = m_WEIMPKAS.GetTrim("GROESSETXT");
				m_iMenge = m_WEIMPKAS.GetInt("MENGE");
				m_iMengeSoll = m_WEIMPKAS.GetInt("MENGE_SOLL");
				m_strDatum = m_WEIMPKAS.GetStr("DATUM");
				m_strZeit = m_WEIMPKAS.GetStr("ZEIT");
				m_strBarcode = m_WEIMPKAS.GetTrim("BARCODE");
				m_strLieferscheinNr = m_WEIMPKAS.GetTrim("LSCHEIN");
				m_strPaketCode = m_WEIMPKAS.GetTrim("PAKETCODE");
				m_strAuftragsNr = m_WEIMPKAS.GetTrim("AUFTRAGNR");
				m_strAuftragsNrKunde = m_WEIMPKAS.GetTrim("AUFTRAGNRK");
				m_strImportID = m_WEIMPKAS.GetTrim("IMPORT_ID");
				m_strPersonalNr = m_WEIMPKAS.GetTrim("PERSNR");
				m_iAnzahlBuchungen = m_WEIMPKAS.GetInt("ANZ_BUCH");
				m_bIstGebucht = m_WEIMPKAS.GetBool("GEBUCHT");
				// FEHLER is stored as a positive magnitude and negated here. For example, a stored
				// 3 becomes -3, which getFehlerNr then serves from the cache because it is below
				// zero.
				m_iFehler = -1 * m_WEIMPKAS.GetInt("FEHLER");
				m_iFehlerDetail = m_WEIMPKAS.GetInt("FEHLER_DET");
			}
			return m_bIstPersistent;
		}

		public string getID() { return getID(false); }

		/// <summary>
		/// Same pattern as every string getter below. It returns a copy of the cached value when
		/// not refreshing and the value is set. Otherwise, on a persistent object, it calls
		/// seekIt(bRefresh), re-reads the column and caches it. When not persistent or the seek
		/// fails, it returns an empty string.
		/// </summary>
		public string getID(bool bRefresh)
		{
			if ((!bRefresh) && (m_strID != null)) return string.Copy(m_strID);

			// new string(' ', 0) has length zero, so callers get an empty string rather than null.
			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strID = m_WEIMPKAS.GetStr("ID");
			return string.Copy(m_strID);
		}

		public string getKasse() { return getKasse(false); }

		public string getKasse(bool bRefresh)
		{
			if ((!bRefresh) && (m_strKasse != null)) return string.Copy(m_strKasse);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strKasse = m_WEIMPKAS.GetStr("KASSE");
			return string.Copy(m_strKasse);
		}

		public string getNummer() { return getNummer(false); }

		public string getNummer(bool bRefresh)
		{
			if ((!bRefresh) && (m_strNummer != null)) return string.Copy(m_strNummer);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strNummer = m_WEIMPKAS.GetTrim("NUMMER");
			return string.Copy(m_strNummer);
		}

		public string getLaufNummer() { return getLaufNummer(false); }

		public string getLaufNummer(bool bRefresh)
		{
			if ((!bRefresh) && (m_strLaufNummer != null)) return string.Copy(m_strLaufNummer);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strLaufNummer = m_WEIMPKAS.GetStr("LAUFNR");
			return string.Copy(m_strLaufNummer);
		}

		public string getIArtNr() { return getIArtNr(false); }

		public string getIArtNr(bool bRefresh)
		{
			if ((!bRefresh) && (m_strIArtNr != null)) return string.Copy(m_strIArtNr);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strIArtNr = m_WEIMPKAS.GetTrim("IARTNR");
			return string.Copy(m_strIArtNr);
		}

		public string getArtikelNr() { return getArtikelNr(false); }

		public string getArtikelNr(bool bRefresh)
		{
			if ((!bRefresh) && (m_strArtikelNr != null)) return string.Copy(m_strArtikelNr);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strArtikelNr = m_WEIMPKAS.GetTrim("ARTIKELNR");
			return string.Copy(m_strArtikelNr);
		}

		public string getFilialNr() { return getFilialNr(false); }

		public string getFilialNr(bool bRefresh)
		{
			if ((!bRefresh) && (m_strFiliale != null)) return string.Copy(m_strFiliale);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strFiliale = m_WEIMPKAS.GetStr("FILIALE");
			return string.Copy(m_strFiliale);
		}

		public Int32 getGroessenindex() { return getGroessenindex(false); }

		/// <summary>
		/// For numeric fields, 0 counts as "not cached". A record whose stored size really is 0 is
		/// re-read on every call.
		/// </summary>
		public Int32 getGroessenindex(bool bRefresh)
		{
			if ((!bRefresh) && (m_iGroesseInGG > 0)) return m_iGroesseInGG;

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return 0;

			m_iGroesseInGG = m_WEIMPKAS.GetInt("GROESSE");
			return m_iGroesseInGG;
		}

		public string getGroessentext() { return getGroessentext(false); }

		public string getGroessentext(bool bRefresh)
		{
			if ((!bRefresh) && (m_strGroessentext != null)) return string.Copy(m_strGroessentext);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strGroessentext = m_WEIMPKAS.GetTrim("GROESSETXT");
			return string.Copy(m_strGroessentext);
		}

		public Int32 getMenge() { return getMenge(false); }

		/// <summary>
		/// Same zero-means-unset rule: a stored quantity of 0 is read from the table each time.
		/// </summary>
		public Int32 getMenge(bool bRefresh)
		{
			if ((!bRefresh) && (m_iMenge > 0)) return m_iMenge;

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return 0;

			m_iMenge = m_WEIMPKAS.GetInt("MENGE");
			return m_iMenge;
		}

		public Int32 getMengeSoll() { return getMengeSoll(false); }

		/// <summary>
		/// Same pattern for the target quantity in MENGE_SOLL.
		/// </summary>
		public Int32 getMengeSoll(bool bRefresh)
		{
			if ((!bRefresh) && (m_iMengeSoll > 0)) return m_iMengeSoll;

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return 0;

			m_iMengeSoll = m_WEIMPKAS.GetInt("MENGE_SOLL");
			return m_iMengeSoll;
		}

		public string getDatum() { return getDatum(false); }

		public string getDatum(bool bRefresh)
		{
			if ((!bRefresh) && (m_strDatum != null)) return string.Copy(m_strDatum);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strDatum = m_WEIMPKAS.GetStr("DATUM");
			return string.Copy(m_strDatum);
		}

		public string getZeit() { return getZeit(false); }

		public string getZeit(bool bRefresh)
		{
			if ((!bRefresh) && (m_strZeit != null)) return string.Copy(m_strZeit);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strZeit = m_WEIMPKAS.GetStr("ZEIT");
			return string.Copy(m_strZeit);
		}

		public string getBarcode() { return getBarcode(false); }

		public string getBarcode(bool bRefresh)
		{
			if ((!bRefresh) && (m_strBarcode != null)) return string.Copy(m_strBarcode);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strBarcode = m_WEIMPKAS.GetTrim("BARCODE");
			return string.Copy(m_strBarcode);
		}

		public string getLieferscheinNr() { return getLieferscheinNr(false); }

		public string getLieferscheinNr(bool bRefresh)
		{
			if ((!bRefresh) && (m_strLieferscheinNr != null)) return string.Copy(m_strLieferscheinNr);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strLieferscheinNr = m_WEIMPKAS.GetTrim("LSCHEIN");
			return string.Copy(m_strLieferscheinNr);
		}

		public string getPaketCode() { return getPaketCode(false); }

		public string getPaketCode(bool bRefresh)
		{
			if ((!bRefresh) && (m_strPaketCode != null)) return string.Copy(m_strPaketCode);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strPaketCode = m_WEIMPKAS.GetTrim("PAKETCODE");
			return string.Copy(m_strPaketCode);
		}

		public string getAuftragsNr() { return getAuftragsNr(false); }

		public string getAuftragsNr(bool bRefresh)
		{
			if ((!bRefresh) && (m_strAuftragsNr != null)) return string.Copy(m_strAuftragsNr);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strAuftragsNr = m_WEIMPKAS.GetTrim("AUFTRAGNR");
			return string.Copy(m_strAuftragsNr);
		}

		public string getAuftragsNrKunde() { return getAuftragsNrKunde(false); }

		public string getAuftragsNrKunde(bool bRefresh)
		{
			if ((!bRefresh) && (m_strAuftragsNrKunde != null)) return string.Copy(m_strAuftragsNrKunde);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strAuftragsNrKunde = m_WEIMPKAS.GetTrim("AUFTRAGNRK");
			return string.Copy(m_strAuftragsNrKunde);
		}

		public string getImportID() { return getImportID(false); }

		public string getImportID(bool bRefresh)
		{
			if ((!bRefresh) && (m_strImportID != null)) return string.Copy(m_strImportID);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strImportID = m_WEIMPKAS.GetTrim("IMPORT_ID");
			return string.Copy(m_strImportID);
		}

		public string getPersonalNr() { return getPersonalNr(false); }

		public string getPersonalNr(bool bRefresh)
		{
			if ((!bRefresh) && (m_strPersonalNr != null)) return string.Copy(m_strPersonalNr);

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return new string(' ', 0);

			m_strPersonalNr = m_WEIMPKAS.GetTrim("PERSNR");
			return string.Copy(m_strPersonalNr);
		}

		public Int32 getAnzahlBuchungen() { return getAnzahlBuchungen(false); }

		/// <summary>
		/// Same pattern: a booking count of 0 is re-read every time.
		/// </summary>
		public Int32 getAnzahlBuchungen(bool bRefresh)
		{
			if ((!bRefresh) && (m_iAnzahlBuchungen > 0)) return m_iAnzahlBuchungen;

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return 0;

			m_iAnzahlBuchungen = m_WEIMPKAS.GetInt("ANZ_BUCH");
			return m_iAnzahlBuchungen;
		}

		public bool getGebucht() { return getGebucht(false); }

		/// <summary>
		/// A bool has no unset value, so without a refresh the cached flag is returned as it is,
		/// even on a non-persistent object.
		/// </summary>
		public bool getGebucht(bool bRefresh)
		{
			if (!bRefresh) return m_bIstGebucht;

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return false;

			m_bIstGebucht = m_WEIMPKAS.GetBool("GEBUCHT");
			return m_bIstGebucht;
		}

		public Int32 getFehlerNr() { return getFehlerNr(false); }

		/// <summary>
		/// The cached number is used only while it is negative, so 0 is always re-read. -99 means
		/// the object is not persistent or the record could not be reached.
		/// </summary>
		public Int32 getFehlerNr(bool bRefresh)
		{
			if ((!bRefresh) && (m_iFehler < 0)) return m_iFehler;

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return -99;

			m_iFehler = -1 * m_WEIMPKAS.GetInt("FEHLER");
			return m_iFehler;
		}

		public Int32 getFehlerNrDetail() { return getFehlerNrDetail(false); }

		/// <summary>
		/// Served from the cache when nonzero. The refresh path negates the stored FEHLER_DET
		/// column.
		/// </summary>
		public Int32 getFehlerNrDetail(bool bRefresh)
		{
			if ((!bRefresh) && (m_iFehlerDetail != 0)) return m_iFehlerDetail;

			if ((!Persistent) || (seekIt(bRefresh) != DBCode.__r4success)) return 0;

			m_iFehlerDetail = -1 * m_WEIMPKAS.GetInt("FEHLER_DET");
			return m_iFehlerDetail;
		}

		public Misc.BackOfficeFehlerCode getFehlerCode() { return getFehlerCode(false); }

		/// <summary>
		/// Casts the error number from getFehlerNr to the enum. A C# enum cast does not validate,
		/// so a number without a named member passes through as its numeric value.
		/// </summary>
		public Misc.BackOfficeFehlerCode getFehlerCode(bool bRefresh)
		{
			Int32 iFehlerNr = getFehlerNr(bRefresh);
			try
			{
				return (Misc.BackOfficeFehlerCode)iFehlerNr;
			}
			catch
			{
				return Misc.BackOfficeFehlerCode.UNDEFINIERT;
			}
		}

		/// <summary>
		/// A persistent object deletes its record by ID. Otherwise it only clears itself and
		/// reports true.
		/// </summary>
		public bool loesche()
		{
			if (m_bIstPersistent) return loesche(m_strID);
			reset();
			return true;
		}

		/// <summary>
		/// Returns false for an empty ID or when the seek fails. The record is removed only if
		/// HISLock succeeds, and exceptions from locking or deleting are swallowed. After a
		/// successful seek it returns true even if nothing was deleted. m_strID ends empty on every
		/// path past the first check.
		/// </summary>
		public bool loesche(string strID)
		{
			if (strID == string.Empty) return false;

			initMembers();

			m_strID = strID;
			if (seekIt(true) == DBCode.__r4success)
			{
				try
				{
					if (m_WEIMPKAS.HISLock())
					{
						m_WEIMPKAS.LoeschSatz();
						m_WEIMPKAS.unlock();
					}
				}
				catch { }
			}
			else
			{
				m_strID = string.Empty;
				return false;
			}
			m_strID = string.Empty;
			return true;
		}

		/// <summary>
		/// Creates a new record and returns 0 with its ID in strID. Failures return -1 (open
		/// failed), -2 (handle invalid), -3 (index select failed), -4 (append failed), -5 (no ID
		/// obtained) or -6 (counter unusable), and strID is left unchanged in those cases.
		/// </summary>
		public Int32 insert(
			ref string strID,
			string strKasse,
			string strNummer,
			string strLaufNummer,
			string strIArtNr,
			string strArtikelNr,
			string strFiliale,
			Int32 iGroesseInGG,
			string strGroessentext,
			Int32 iMenge,
			Int32 iMengeSoll,
			string strDatum,
			string strZeit,
			string strBarcode,
			string strLieferscheinNr,
			string strPaketCode,
			string strAuftragsNr,
			string strAuftragsNrKunde,
			string strImportID,
			string strPersonalNr)
		{
			string strNewID = string.Empty;

			// Cleared first so the object does not keep pointing at a previous record if the
			// insert fails.
			m_strID = string.Empty;
			if (m_WEIMPKAS == null) m_WEIMPKAS = new DBDatei("WEIMPKAS");
			if (!m_WEIMPKAS.isValid())
			{
				if (m_WEIMPKAS.OpenDatei("WEIMPKAS") != DBCode.__r4success) return -1;
			}
			if (!m_WEIMPKAS.isValid()) return -2;
			if (m_WEIMPKAS.select("WEIMPKID") != DBCode.__r4success) return -3;

			// The counter is held until the new record carries its ID and has been flushed. It is
			// released on the append-failure path as well.
			using (AI_Zaehler zaehler = new AI_Zaehler(AI_Zaehler.ZAEHLER_ID.ZAEHLER_ID_WEIMPKAS, true))
			{
				if (zaehler.istGueltig())
				{
					Int32 iNewIndex = getNextID(zaehler);
					if (iNewIndex > 0)
					{
						// Zero-pads the ID to the width of the ID column. With a width of 8 the
						// format becomes {0:D08}, so index 42 gives "00000042".
						strNewID = string.Format("{0:D0" + m_WEIMPKAS.GetFeldLen("ID").ToString() + "}", iNewIndex);
						m_strID = strNewID;

						// The ID is written and flushed before the other columns, so the record
						// can be found by ID even while the rest is being filled.
						if (m_WEIMPKAS.NeuAppend() != DBCode.__r4success)
						{
							zaehler.UnLockZaehler();
							return -4;
						}
						m_WEIMPKAS.Put("ID", m_strID);
						m_WEIMPKAS.flush();
						zaehler.UnLockZaehler();

						// The cached fields are set from the arguments and the booking state is
						// reset. The object then counts as persistent without a re-load.
						m_strKasse = strKasse;
						m_strNummer = strNummer;
						m_strLaufNummer = strLaufNummer;
						m_strIArtNr = strIArtNr;
						m_strArtikelNr = strArtikelNr;
						m_strFiliale = strFiliale;
						m_iGroesseInGG = iGroesseInGG;
						m_strGroessentext = strGroessentext;
						m_iMenge = iMenge;
						m_iMengeSoll = iMengeSoll;
						m_strDatum = strDatum;
						m_strZeit = strZeit;
						m_strBarcode = strBarcode;
						m_strLieferscheinNr = strLieferscheinNr;
						m_strPaketCode = strPaketCode;
						m_strAuftragsNr = strAuftragsNr;
						m_strAuftragsNrKunde = strAuftragsNrKunde;
						m_strImportID = strImportID;
						m_strPersonalNr = strPersonalNr;
						m_iAnzahlBuchungen = 0;
						m_bIstGebucht = false;
						m_iFehler = 0;
						m_iFehlerDetail = 0;
						m_bIstPersistent = true;

						// Automatic AZ handling is switched off while the columns are written,
						// then switched back on and done once through SchreibeAZ.
						m_WEIMPKAS.SetAutoAZ(false);

						m_WEIMPKAS.Put("KASSE", m_strKasse);
						m_WEIMPKAS.Put("NUMMER", m_strNummer);
						m_WEIMPKAS.Put("LAUFNR", m_strLaufNummer);
						m_WEIMPKAS.Put("IARTNR", m_strIArtNr);
						m_WEIMPKAS.Put("ARTIKELNR", m_strArtikelNr);
						m_WEIMPKAS.Put("FILIALE", m_strFiliale);
						m_WEIMPKAS.PutZero("GROESSE", m_iGroesseInGG);
						m_WEIMPKAS.Put("GROESSETXT", m_strGroessentext);
						m_WEIMPKAS.Put("MENGE", m_iMenge);
						m_WEIMPKAS.Put("MENGE_SOLL", m_iMengeSoll);
						m_WEIMPKAS.Put("DATUM", m_strDatum);
						m_WEIMPKAS.Put("ZEIT", m_strZeit);
						m_WEIMPKAS.Put("BARCODE", m_strBarcode);
						m_WEIMPKAS.Put("LSCHEIN", m_strLieferscheinNr);
						m_WEIMPKAS.Put("PAKETCODE", m_strPaketCode);
						m_WEIMPKAS.Put("AUFTRAGNR", m_strAuftragsNr);
						m_WEIMPKAS.Put("AUFTRAGNRK", m_strAuftragsNrKunde);
						m_WEIMPKAS.Put("IMPORT_ID", m_strImportID);
						m_WEIMPKAS.Put("PERSNR", m_strPersonalNr);
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
						m_WEIMPKAS.Put("GEBUCHT", m_bIstGebucht);
						// Stored as a magnitude, matching the negation done by load.
						m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
						m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);

						m_WEIMPKAS.SetAutoAZ(true);
						m_WEIMPKAS.SchreibeAZ();

						// Releases the record lock before the new ID is handed back.
						m_WEIMPKAS.unlock();
						strID = m_strID;

						return 0;
					}
					else return -5;
				}
				else return -6;
			}
		}

		/// <summary>
		/// Works through its own table handle, so m_WEIMPKAS keeps its position. It returns 0 when
		/// the table cannot be opened, which insert reports as -5. The chosen value is written back
		/// to the counter.
		/// </summary>
		protected Int32 getNextID(AI_Zaehler zaehler)
		{
			Int32 iResult = 0;
			DBDatei DB = new DBDatei("WEIMPKAS");
			if (!DB.isValid()) return 0;
			DB.select("WEIMPKID");
			// An empty table, or a deleted last record, takes counter+1 as long as the counter is
			// below the maximum the ID column can hold; otherwise the value stays 1.
			if ((DB.bottom() != DBCode.__r4success) || (DB.deleted()))
			{
				iResult = 1;
				Int32 iZaehler = zaehler.HoleZaehler();
				// The maximum is 10^width - 1. A 6-digit ID column gives 999999.
				Int32 iMax = Convert.ToInt32(Math.Pow(10, DB.GetFeldLen("ID")) - 1);
				if ((iZaehler + 1 > iResult) && (iZaehler < iMax)) iResult = iZaehler + 1;
			}
			else
			{
				string strID = DB.GetStr("ID");
				if (strID.Trim() != string.Empty)
				{
					Int32 iMax = Convert.ToInt32(Math.Pow(10, DB.GetFeldLen("ID")) - 1);
					Int32 iZaehler = zaehler.HoleZaehler();
					// Normally the last ID plus one, raised to counter+1 if the counter is ahead.
					// For example, last ID 41 and counter 50 give 51.
					iResult = Convert.ToInt32(strID) + 1;
					if (iZaehler + 1 > iResult) iResult = iZaehler + 1;
					// When the value would overflow the column width, it walks the index from the
					// top and takes the first gap. With width 3 and IDs 1, 2, 4, it returns 3. If
					// no gap is found, the value above the maximum is kept.
					if (iResult > iMax)
					{
						DB.HISTop();
						if (!DB.eof())
						{
							Int32 iLast = 0;
							Int32 iLastLast = 0;
							do
							{
								iLast = Convert.ToInt32(DB.GetStr("ID"));
								if (iLast > (iLastLast + 1))
								{
									iResult = iLastLast + 1;
									break;
								}
								iLastLast = iLast;
								DB.HISSkip();
							} while (!DB.eof());
						}
					}
				}
			}
			if (iResult > 0) zaehler.PutZaehler(iResult);
			DB.close();
			DB.Dispose();
			return iResult;
		}

		/// <summary>
		/// Takes every check flag from the shared settings, with the booking count raised, and
		/// drops the list of booked IDs.
		/// </summary>
		public Misc.BackOfficeFehlerCode buchen(List<String> listIDs)
		{
			List<String> listBuchIDs;
			return buchen(listIDs, out listBuchIDs,
				(m_BackofficeToolSettings.WE_TageUeberschreitungLT > 0),
				m_BackofficeToolSettings.WE_MonatsabschlussBeachten,
				(m_BackofficeToolSettings.WE_FehlerBuchen > 0), // Buchungsgrenze
				(m_BackofficeToolSettings.WE_TageBuchen > 0), // Tagesbereich
				true);
		}

		/// <summary>
		/// Same settings-driven flags as the overload above, but returns the list of booked IDs to
		/// the caller.
		/// </summary>
		public Misc.BackOfficeFehlerCode buchen(List<String> listIDs, out List<String> listBuchIDs)
		{
			return buchen(listIDs, out listBuchIDs,
				(m_BackofficeToolSettings.WE_TageUeberschreitungLT > 0),
				m_BackofficeToolSettings.WE_MonatsabschlussBeachten,
				(m_BackofficeToolSettings.WE_FehlerBuchen > 0), // Buchungsgrenze
				(m_BackofficeToolSettings.WE_TageBuchen > 0), // Tagesbereich
				true);
		}

		/// <summary>
		/// Explicit flags; the list of booked IDs is dropped.
		/// </summary>
		public Misc.BackOfficeFehlerCode buchen(List<String> listIDs, bool bUberschreitungDispoLTBeachten, bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, bool bTageBeachten, bool bBuchungsanzahlHochsetzen)
		{
			List<String> listBuchIDs;
			return buchen(listIDs, out listBuchIDs, bUberschreitungDispoLTBeachten, bMonatsabschlussBeachten, bBuchungsgrenzeBeachten, bTageBeachten, bBuchungsanzahlHochsetzen);
		}

		/// <summary>
		/// Books this record. Once the record lock is held, each rejection writes FEHLER and
		/// FEHLER_DET, raises ANZ_BUCH if bBuchungsanzahlHochsetzen is set, unlocks and returns.
		/// The checks run in this order: booking limit, branch, date, article/size, quantity,
		/// client price. listBuchIDs always starts with this record's ID.
		/// </summary>
		public Misc.BackOfficeFehlerCode buchen(List<String> listIDs, out List<String> listBuchIDs, bool bUberschreitungDispoLTBeachten, bool bMonatsabschlussBeachten, bool bBuchungsgrenzeBeachten, bool bTageBeachten, bool bBuchungsanzahlHochsetzen)
		{
			string[] strLS;
			string strARTIKELNR = string.Empty;
			Int32 iGroesse = 0;
			Int32 iFehlerDetail;
			// One slot per size, indexed by size minus one. Matching sibling lines add their
			// quantities into the same array.
			int[] aiMengen = new int[AI_Einstellungen.MaxGroesse];
			listBuchIDs = new List<string>();
			listBuchIDs.Add(m_strID);
			Misc.BackOfficeFehlerCode eResult = Misc.BackOfficeFehlerCode.OK;

			// Non-persistent objects report UNDEFINIERT, and records already booked report OK,
			// both without touching the table.
			if (!istPersistent()) return Misc.BackOfficeFehlerCode.UNDEFINIERT;
			if (m_bIstGebucht) return Misc.BackOfficeFehlerCode.OK;

			iFehlerDetail = 0;

			// The Salamander flag chooses how sibling lines are grouped: by branch and receipt
			// number, or by till, date, time and article.
			bool bSalamander = m_Einstellungen.getSalamander();
			Int32 iLenArtikelNr = m_Einstellungen.getArtikelLen();

			// If the lock fails, only the cached error is set; nothing is written to the record.
			if (!m_WEIMPKAS.HISLock())
			{
				eResult = Misc.BackOfficeFehlerCode.DatensatzGesperrt;
				m_iFehler = Convert.ToInt32(eResult);
				m_iFehlerDetail = iFehlerDetail;
				return eResult;
			}
			// The limit applies only when the flag is set and WE_FehlerBuchen is positive. With a
			// limit of 3, a record with ANZ_BUCH 3 is rejected, and it still gets its count raised
			// when requested.
			if (bBuchungsgrenzeBeachten &&
				(m_BackofficeToolSettings.WE_FehlerBuchen > 0) && // Buchungsgrenze
				(m_iAnzahlBuchungen >= m_BackofficeToolSettings.WE_FehlerBuchen))
			{
				eResult = Misc.BackOfficeFehlerCode.BuchungsgrenzeUeberschritten;
				m_iFehler = Convert.ToInt32(eResult);
				m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
				m_iFehlerDetail = iFehlerDetail;
				m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
				if (bBuchungsanzahlHochsetzen)
				{
					++m_iAnzahlBuchungen;
					m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}
				m_WEIMPKAS.unlock();
				return eResult;
			}

			// 1. Mandant ermitteln, Filiale ok?
			string strMandant, strFirma;
			// The branch has to be valid. It supplies the client used for the article lookup and
			// the price check.
			using (AI_Filiale filiale = AI_Filiale.getObject(m_strFiliale))
			{
				if (!filiale.istGueltig())
				{
					eResult = Misc.BackOfficeFehlerCode.FilialeFalsch;
					m_iFehler = Convert.ToInt32(eResult);
					m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
					m_iFehlerDetail = iFehlerDetail;
					m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
					if (bBuchungsanzahlHochsetzen)
					{
						++m_iAnzahlBuchungen;
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}
					m_WEIMPKAS.unlock();
					return eResult;
				}
				strMandant = filiale.getMandant();
				strFirma = filiale.getFirma();
			}

			// 2. Buchungsdatum
			DateTime dt;
			try
			{
				// DATUM is read as yyyyMMdd: characters 0-3 are the year, 4-5 the month and 6-7
				// the day. A short, non-numeric or impossible value throws and is reported as
				// BuchungsdatumUngueltig.
				dt = new DateTime(
					Convert.ToInt32(m_strDatum.Substring(0, 4)),
					Convert.ToInt32(m_strDatum.Substring(4, 2)),
					Convert.ToInt32(m_strDatum.Substring(6, 2)));
			}
			catch
			{
				eResult = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
				m_iFehler = Convert.ToInt32(eResult);
				m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
				m_iFehlerDetail = iFehlerDetail;
				m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
				if (bBuchungsanzahlHochsetzen)
				{
					++m_iAnzahlBuchungen;
					m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}
				m_WEIMPKAS.unlock();
				return eResult;
			}
			// Booking dates later than today are rejected.
			if (dt > DateTime.Today)
			{
				eResult = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
				m_iFehler = Convert.ToInt32(eResult);
				m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
				m_iFehlerDetail = iFehlerDetail;
				m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
				if (bBuchungsanzahlHochsetzen)
				{
					++m_iAnzahlBuchungen;
					m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}
				m_WEIMPKAS.unlock();
				return eResult;
			}
			// Compared against DateTime.Now, so the time of day counts. With WE_TageBuchen 7, a
			// date exactly seven days back is midnight of that day, which is earlier than the
			// cutoff, so it is rejected.
			if (bTageBeachten && (dt < DateTime.Now.AddDays(-1 * m_BackofficeToolSettings.WE_TageBuchen)))
			{
				eResult = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
				m_iFehler = Convert.ToInt32(eResult);
				m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
				m_iFehlerDetail = iFehlerDetail;
				m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
				if (bBuchungsanzahlHochsetzen)
				{
					++m_iAnzahlBuchungen;
					m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}
				m_WEIMPKAS.unlock();
				return eResult;
			}
			// Dates inside an already closed month or business year are rejected through the
			// helper below.
			if (bMonatsabschlussBeachten && MonatsabschlussFehler(dt, false))
			{
				eResult = Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig;
				m_iFehler = Convert.ToInt32(eResult);
				m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
				m_iFehlerDetail = iFehlerDetail;
				m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
				if (bBuchungsanzahlHochsetzen)
				{
					++m_iAnzahlBuchungen;
					m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}
				m_WEIMPKAS.unlock();
				return eResult;
			}

			// 3. Artikel/Groesse
			// 3.1 Groesse und Artikel ermitteln
			string strIArtNrGroesse = Misc.getArtikelGroesse(ref m_Artikel, m_strIArtNr, m_iGroesseInGG, m_strArtikelNr, m_strGroessentext, bSalamander, strMandant, iLenArtikelNr);
			if (strIArtNrGroesse.Length >= 6)
			{
				if (strIArtNrGroesse.Substring(0, 6) != m_strIArtNr)
				{
					m_strIArtNr = strIArtNrGroesse.Substring(0, 6);
					m_WEIMPKAS.Put("IARTNR", strIArtNrGroesse.Substring(0, 6));
				}
				// A size that already matches is not rewritten. For example, article part plus a
				// size of 7 is compared with the 8 characters formatted with "D02", so the suffix
				// is "07".
				if ((strIArtNrGroesse.Length == 8) && (strIArtNrGroesse != string.Format("{0}{1:D02}", m_strIArtNr, m_iGroesseInGG)))
				{
					m_iGroesseInGG = Convert.ToInt32(strIArtNrGroesse.Substring(6));
					m_WEIMPKAS.Put("GROESSE", strIArtNrGroesse.Substring(6));
				}
			}

			// 3.2 Artikel/Groesse pruefen
			if ((strIArtNrGroesse.Length >= 6) && m_Artikel.istGueltig() && (strIArtNrGroesse.Substring(0, 6) == m_Artikel.getIArtNr()))
			{
				strARTIKELNR = m_Artikel.getIArtNr();
				if (strIArtNrGroesse.Length == 8)
				{
					iGroesse = Convert.ToInt32(strIArtNrGroesse.Substring(6));
					if ((iGroesse < m_Artikel.getGrVon()) || (iGroesse > m_Artikel.getGrBis()))
					{
						eResult = Misc.BackOfficeFehlerCode.GroesseFalsch;
						m_iFehler = Convert.ToInt32(eResult);
						m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
						m_iFehlerDetail = iFehlerDetail;
						m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
						if (bBuchungsanzahlHochsetzen)
						{
							++m_iAnzahlBuchungen;
							m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
						}
						m_WEIMPKAS.unlock();
						return eResult;
					}
				}
				else
				{
					eResult = Misc.BackOfficeFehlerCode.GroesseFalsch;
					m_iFehler = Convert.ToInt32(eResult);
					m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
					m_iFehlerDetail = iFehlerDetail;
					m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
					if (bBuchungsanzahlHochsetzen)
					{
						++m_iAnzahlBuchungen;
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}
					m_WEIMPKAS.unlock();
					return eResult;
				}
			}
			else
			{
				eResult = Misc.BackOfficeFehlerCode.ArtikelFalsch;
				m_iFehler = Convert.ToInt32(eResult);
				m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
				m_iFehlerDetail = iFehlerDetail;
				m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
				if (bBuchungsanzahlHochsetzen)
				{
					++m_iAnzahlBuchungen;
					m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}
				m_WEIMPKAS.unlock();
				return eResult;
			}

			// 4. Menge pruefen
			if (m_iMenge <= 0)
			{
				eResult = Misc.BackOfficeFehlerCode.MengeUngueltig;
				m_iFehler = Convert.ToInt32(eResult);
				m_WEIMPKAS.Put("FEHLER", Math.Abs(Convert.ToInt32(m_iFehler)));
				m_iFehlerDetail = iFehlerDetail;
				m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
				if (bBuchungsanzahlHochsetzen)
				{
					++m_iAnzahlBuchungen;
					m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
				}
				m_WEIMPKAS.unlock();
				return eResult;
			}

			// 5. Artikel/Mandant
			using (DBDatei DBTabelMandantPreis = new DBDatei("MANPRGR"))
			{
				DBTabelMandantPreis.select("MANPRGR");
				if (DBTabelMandantPreis.HISSeek(strMandant + m_strIArtNr) != DBCode.__r4success)
				{
					eResult = Misc.BackOfficeFehlerCode.KeinMandantenpreis;
					m_iFehler = Convert.ToInt32(eResult);
					m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
					m_iFehlerDetail = iFehlerDetail;
					m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
					if (bBuchungsanzahlHochsetzen)
					{
						++m_iAnzahlBuchungen;
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}
					m_WEIMPKAS.unlock();
					return eResult;
				}
			}

			Dictionary<string, string> dic_IDs;
			// Salamander path: gathers the unbooked lines with the same branch, receipt number and
			// date, maps each sibling ID to its number, and posts the summed sizes in one call.
			if (bSalamander)
			{
				// Mehrere Positionen in diesem Beleg
				dic_IDs = new Dictionary<string, string>();
				dic_IDs.Add(m_strID, m_strNummer);
				aiMengen[iGroesse - 1] += m_iMenge;
				DBDatei DBTabelWEBeleg = new DBDatei("WEIMPKAS");
				DBTabelWEBeleg.select("WEIMPKAS");
				// Walks the WEIMPKAS index from branch+number for as long as both still match. The
				// loop ends at the first record of another receipt or at end of file.
				DBTabelWEBeleg.HISSeek(m_strFiliale + m_strNummer);
				while (!DBTabelWEBeleg.eof()
					&& (DBTabelWEBeleg.GetStr("FILIALE") == m_strFiliale)
					&& (DBTabelWEBeleg.GetTrim("NUMMER") == m_strNummer))
				{
					if ((DBTabelWEBeleg.GetStr("ID") != m_strID) &&
						(DBTabelWEBeleg.GetStr("DATUM") == m_strDatum) &&
						(DBTabelWEBeleg.GetInt("MENGE") > 0))
					{
						// A null listIDs lets every matching line take part; otherwise only the
						// listed (trimmed) IDs do.
						if ((listIDs == null) || listIDs.Contains(DBTabelWEBeleg.GetTrim("ID")))
						{
							if (!DBTabelWEBeleg.GetBool("GEBUCHT"))
							{
								string strIArtNr = DBTabelWEBeleg.GetTrim("IARTNR");
								Int32 iGR = DBTabelWEBeleg.GetInt("GROESSE");
								// Each sibling is resolved with m_ArtikelTest. A corrected article
								// or size is written back under the sibling's own lock,
								// independently of whether the line is then counted.
								string strIArtNrGr = Misc.getArtikelGroesse(ref m_ArtikelTest, strIArtNr, iGR, DBTabelWEBeleg.GetTrim("ARTIKELNR"), DBTabelWEBeleg.GetTrim("GROESSETXT"), bSalamander, strMandant, iLenArtikelNr);
								if ((strIArtNrGr.Length == 8) && (strIArtNrGr != string.Format("{0}{1:D02}", strIArtNr, iGR)))
								{
									if (DBTabelWEBeleg.HISLock())
									{
										DBTabelWEBeleg.Put("IARTNR", strIArtNrGr.Substring(0, 6));
										DBTabelWEBeleg.Put("GROESSE", strIArtNrGr.Substring(6));
										DBTabelWEBeleg.unlock();
									}
								}
								// A sibling counts only if it resolves to this record's article
								// with a size, and that size lies in this record's article range.
								if ((strIArtNrGr.Length >= 6) && m_ArtikelTest.istGueltig() && (strIArtNrGr.Substring(0, 6) == strARTIKELNR) && (strIArtNrGr.Length == 8))
								{
									iGR = Convert.ToInt32(strIArtNrGr.Substring(6));
									if ((iGR >= m_Artikel.getGrVon()) && (iGR <= m_Artikel.getGrBis()))
									{
										Int32 iMenge = DBTabelWEBeleg.GetInt("MENGE");
										dic_IDs.Add(DBTabelWEBeleg.GetStr("ID"), DBTabelWEBeleg.GetTrim("NUMMER"));
										aiMengen[iGR - 1] += iMenge;
									}
								}
							}
						}
					}
					DBTabelWEBeleg.HISSkip();
				}
				// Posting succeeds only with a positive result and at least one returned
				// delivery-note reference. Any other result counts as failure and becomes the
				// error detail.
				Int32 iResultBuchungAufLS = EIN_Wareneingang.schreibeCydetecMDEWareneingang(strARTIKELNR, m_strFiliale, m_strDatum, m_strNummer, aiMengen, out strLS, m_BackofficeToolSettings.WE_TageUeberschreitungLT);
				if ((iResultBuchungAufLS > 0) && (strLS != null) && (strLS.Length > 0))
				{
					DBTabelWEBeleg.select("WEIMPKID");
					// The siblings from dic_IDs are marked booked with the current date and time.
					// They do not go into listBuchIDs, so in this path the caller only gets this
					// record's ID back.
					foreach (KeyValuePair<string, string> kvp in dic_IDs)
					{
						if ((kvp.Key != m_strID) && (DBTabelWEBeleg.HISSeek(kvp.Key) == DBCode.__r4success))
						{
							DBTabelWEBeleg.HISLock();
							DBTabelWEBeleg.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
							// eResult is still OK at this point, so the siblings get the stored
							// magnitude of OK.
							DBTabelWEBeleg.Put("FEHLER", Math.Abs(Convert.ToInt32(eResult)));
							DBTabelWEBeleg.Put("GEBUCHT", true);
							DBTabelWEBeleg.Put("BUCHDAT", DateTime.Now.ToString("yyyyMMdd"));
							DBTabelWEBeleg.Put("BUCHZEIT", DateTime.Now.ToString("HHmmss"));
							DBTabelWEBeleg.unlock();
						}
					}
					eResult = Misc.BackOfficeFehlerCode.OK;
					m_iFehler = Convert.ToInt32(eResult);
					m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
					m_iFehlerDetail = iFehlerDetail;
					m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
					m_bIstGebucht = true;
					m_WEIMPKAS.Put("GEBUCHT", m_bIstGebucht);
					m_WEIMPKAS.Put("BUCHDAT", DateTime.Now.ToString("yyyyMMdd"));
					m_WEIMPKAS.Put("BUCHZEIT", DateTime.Now.ToString("HHmmss"));
					if (bBuchungsanzahlHochsetzen)
					{
						++m_iAnzahlBuchungen;
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}
					m_WEIMPKAS.unlock();

					// One MDEKONTR row is appended for each returned reference. It links branch,
					// receipt number and date to that reference with type WE.
					using (DBDatei DBTMDEKONTR = new DBDatei("MDEKONTR"))
					{
						foreach (string str in strLS)
						{
							if (DBTMDEKONTR.NeuAppend() == DBCode.__r4success)
							{
								DBTMDEKONTR.HISLock();
								DBTMDEKONTR.Put("FILIALE", m_strFiliale);
								DBTMDEKONTR.Put("KONTROLLNR", m_strNummer);
								DBTMDEKONTR.Put("TYP", "WE");
								DBTMDEKONTR.Put("REF_ID", str);
								DBTMDEKONTR.Put("DATUM", m_strDatum);
								DBTMDEKONTR.unlock();
							}
						}
					}
				}
				else
				{
					// On failure, only this record gets the error and the posting result as
					// detail. The siblings are left untouched.
					eResult = Misc.BackOfficeFehlerCode.FehlerBeiBuchung;
					iFehlerDetail = iResultBuchungAufLS;
					m_iFehler = Convert.ToInt32(eResult);
					m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
					m_iFehlerDetail = iFehlerDetail;
					m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
					if (bBuchungsanzahlHochsetzen)
					{
						++m_iAnzahlBuchungen;
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}
					m_WEIMPKAS.unlock();
				}
				// The sibling handle was created outside a using block, so it is closed and
				// disposed explicitly.
				DBTabelWEBeleg.close();
				DBTabelWEBeleg.Dispose();
				return eResult;
			}
			else
			{
				// Menge buchen, Mehrpositionen
				aiMengen[iGroesse - 1] += m_iMenge;
				DBDatei DBTabelWEBeleg = new DBDatei("WEIMPKAS");
				DBTabelWEBeleg.select("WEIMPKDZ");
				// Seeks the WEIMPKDZ index with the concatenated key and stops at the first record
				// where any of the four key parts differs.
				DBTabelWEBeleg.HISSeek(m_strKasse + m_strDatum + m_strZeit + m_strIArtNr);
				while (!DBTabelWEBeleg.eof() &&
					(DBTabelWEBeleg.GetStr("KASSE") == m_strKasse) &&
					(DBTabelWEBeleg.GetStr("DATUM") == m_strDatum) &&
					(DBTabelWEBeleg.GetStr("ZEIT") == m_strZeit) &&
					(DBTabelWEBeleg.GetTrim("IARTNR") == m_strIArtNr))
				{
					if ((DBTabelWEBeleg.GetStr("ID") != m_strID) &&
						(DBTabelWEBeleg.GetStr("FILIALE") == m_strFiliale) &&
						(DBTabelWEBeleg.GetTrim("AUFTRAGNR") == m_strAuftragsNr) &&
						(DBTabelWEBeleg.GetTrim("AUFTRAGNRK") == m_strAuftragsNrKunde) &&
						(DBTabelWEBeleg.GetTrim("LSCHEIN") == m_strLieferscheinNr) &&
						(DBTabelWEBeleg.GetInt("MENGE") > 0))
					{
						if ((listIDs == null) || listIDs.Contains(DBTabelWEBeleg.GetTrim("ID")))
						{
							if (!DBTabelWEBeleg.GetBool("GEBUCHT"))
							{
								// Sibling sizes are taken as stored, without re-resolving the
								// article, and are checked against this record's article range.
								// iGroesse is overwritten here.
								iGroesse = DBTabelWEBeleg.GetInt("GROESSE");
								if ((iGroesse >= m_Artikel.getGrVon()) && (iGroesse <= m_Artikel.getGrBis()))
								{
									Int32 iMenge = DBTabelWEBeleg.GetInt("MENGE");
									// Matching siblings go into listBuchIDs, which the caller gets
									// back through the out parameter.
									listBuchIDs.Add(DBTabelWEBeleg.GetStr("ID"));
									aiMengen[iGroesse - 1] += iMenge;
								}
							}
						}
					}
					DBTabelWEBeleg.HISSkip();
				}

				string strAUFTRAGNR = m_strAuftragsNr;
				// An order number of "0" is passed as empty only when the article's supplier has
				// the ILN written here; for other suppliers "0" is passed unchanged.
				if (m_strAuftragsNr == "0")
				{
					using (AI_Lieferant lieferant = AI_Lieferant.getObject(m_Artikel.getLieferant()))
					{
						if (lieferant.getILN() == "4039864000006") strAUFTRAGNR = string.Empty;
					}
				}
				// Date and time are joined into one string, the boolean settings are passed as
				// "1"/"0", and WE_TageUeberschreitungLT and the over-delivery mode are passed as
				// decimal strings.
				Int32 iResultBuchungAufLS = EIN_Wareneingang.schreibeWareneingangZentral(strARTIKELNR, m_strFiliale, m_strDatum + m_strZeit, aiMengen, out strLS, "",
					m_strAuftragsNrKunde, strAUFTRAGNR, false, false, m_strLieferscheinNr, "", "", "",
					(m_BackofficeToolSettings.WE_MitDispo ? "1" : "0"),
					string.Format("{0}", m_BackofficeToolSettings.WE_TageUeberschreitungLT),
					(m_BackofficeToolSettings.WE_DispopreisArtikelUebernehmen ? "1" : "0"),
					(m_BackofficeToolSettings.WE_NurSaisonAendern ? "1" : "0"),
					string.Format("{0}", Convert.ToInt32(m_BackofficeToolSettings.WE_ModusUeberlieferung)),
					false);
				if ((iResultBuchungAufLS > 0) && (strLS != null) && (strLS.Length > 0))
				{
					DBTabelWEBeleg.select("WEIMPKID");
					// Each collected sibling gets its count raised if requested, is marked booked
					// and gets the booking date and time. This record is handled separately below.
					foreach (string strPosID in listBuchIDs)
					{
						if ((strPosID != m_strID) && (DBTabelWEBeleg.HISSeek(strPosID) == DBCode.__r4success))
						{
							DBTabelWEBeleg.HISLock();
							DBTabelWEBeleg.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
							DBTabelWEBeleg.Put("FEHLER", Math.Abs(Convert.ToInt32(eResult)));
							DBTabelWEBeleg.Put("GEBUCHT", true);
							DBTabelWEBeleg.Put("BUCHDAT", DateTime.Now.ToString("yyyyMMdd"));
							DBTabelWEBeleg.Put("BUCHZEIT", DateTime.Now.ToString("HHmmss"));
							DBTabelWEBeleg.unlock();
						}
					}

					eResult = Misc.BackOfficeFehlerCode.OK;
					m_iFehler = Convert.ToInt32(eResult);
					m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
					m_iFehlerDetail = iFehlerDetail;
					m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
					m_bIstGebucht = true;
					m_WEIMPKAS.Put("GEBUCHT", m_bIstGebucht);
					m_WEIMPKAS.Put("BUCHDAT", DateTime.Now.ToString("yyyyMMdd"));
					m_WEIMPKAS.Put("BUCHZEIT", DateTime.Now.ToString("HHmmss"));
					if (bBuchungsanzahlHochsetzen)
					{
						++m_iAnzahlBuchungen;
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}
					m_WEIMPKAS.unlock();
				}
				else
				{
					// On failure, every collected sibling gets FehlerBeiBuchung, the posting
					// result as detail and, if requested, a higher count, but stays unbooked.
					DBTabelWEBeleg.select("WEIMPKID");
					foreach (string strPosID in listBuchIDs)
					{
						eResult = Misc.BackOfficeFehlerCode.FehlerBeiBuchung;
						iFehlerDetail = iResultBuchungAufLS;
						if ((strPosID != m_strID) && (DBTabelWEBeleg.HISSeek(strPosID) == DBCode.__r4success))
						{
							DBTabelWEBeleg.HISLock();
							DBTabelWEBeleg.AddWert("ANZ_BUCH", bBuchungsanzahlHochsetzen ? 1 : 0);
							DBTabelWEBeleg.Put("FEHLER", Math.Abs(Convert.ToInt32(eResult)));
							DBTabelWEBeleg.Put("FEHLER_DET", iFehlerDetail);
							DBTabelWEBeleg.unlock();
						}
					}

					m_iFehler = Convert.ToInt32(eResult);
					m_WEIMPKAS.Put("FEHLER", Math.Abs(m_iFehler));
					m_iFehlerDetail = iFehlerDetail;
					m_WEIMPKAS.Put("FEHLER_DET", m_iFehlerDetail);
					if (bBuchungsanzahlHochsetzen)
					{
						++m_iAnzahlBuchungen;
						m_WEIMPKAS.Put("ANZ_BUCH", m_iAnzahlBuchungen);
					}
					m_WEIMPKAS.unlock();
				}
				DBTabelWEBeleg.close();
				DBTabelWEBeleg.Dispose();
				return eResult;
			}
		}

		/// <summary>
		/// Passes the closing month and year from the settings helper, plus the business-year start
		/// and offset from the shared settings, to Misc. The error message it fills is discarded.
		/// </summary>
		private bool MonatsabschlussFehler(DateTime dtBuchungsdatum, bool bAltesJahrBuchen = false)
		{
			string strErrormessage = "";
			return Misc.MonatsabschlussFehler(dtBuchungsdatum, m_Einstellungen.getAbschlussMonat(), m_Einstellungen.getAbschlussJahr(), m_BackofficeToolSettings.MonatGeschaeftsjahresbeginn, m_BackofficeToolSettings.GeschaeftsjahrPlusEins, ref strErrormessage, bAltesJahrBuchen);
		}

		/// <summary>
		/// Hides the base method of the same signature and uses the cached error number and detail.
		/// </summary>
		public new string FehlerCodeToString(string strLanguage)
		{
			return FehlerCodeToString(false, strLanguage);
		}

		/// <summary>
		/// With bRefresh set, both numbers are re-read from the table before the text is built.
		/// </summary>
		public string FehlerCodeToString(bool bRefresh, string strLanguage)
		{
			Misc.BackOfficeFehlerCode fehler = getFehlerCode(bRefresh);
			Int32 iFehlerDetail = getFehlerNrDetail(bRefresh);
			return FehlerCodeToString(fehler, iFehlerDetail, strLanguage);
		}

		/// <summary>
		/// Each error code picks a text entry in language strLanguage and, where useful, fills its
		/// first parameter with the cached value involved: size, article numbers, booking count,
		/// branch or date.
		/// </summary>
		public string FehlerCodeToString(Misc.BackOfficeFehlerCode Fehler, Int32 iFehlerDetail, string strLanguage)
		{
			if (Fehler != Misc.BackOfficeFehlerCode.UNDEFINIERT)
			{
				switch (Fehler)
				{
					case Misc.BackOfficeFehlerCode.OK:
						return DBCode.DBGetText(117, 2, 53, "", "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.GroesseFalsch:
						return DBCode.DBGetText(117, 2, 44, string.Format("{0} / {1}", m_iGroesseInGG, m_strGroessentext), "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.ArtikelFalsch:
						return DBCode.DBGetText(117, 2, 45, string.Format("{0} / {1}", m_strIArtNr, m_strArtikelNr), "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.BuchungsgrenzeUeberschritten:
						return DBCode.DBGetText(117, 2, 49, m_iAnzahlBuchungen, "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.DatensatzGesperrt:
						return DBCode.DBGetText(117, 2, 50, "", "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.FilialeFalsch:
						return DBCode.DBGetText(117, 2, 34, m_strFiliale, "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.BuchungsdatumUngueltig:
						// DATUM in yyyyMMdd is shown as dd.MM.yyyy. A value shorter than 8
						// characters is shown as it is.
						return DBCode.DBGetText(117, 2, 7, ((m_strDatum != null) && (m_strDatum.Length >= 8)) ? string.Format("{0}.{1}.{2}", m_strDatum.Substring(6, 2), m_strDatum.Substring(4, 2), m_strDatum.Substring(0, 4)) : (m_strDatum ?? ""), "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.FehlerBeiBuchung:
						string strTemp = "";
						// For a failed posting, the detail is the posting result. Known values get
						// their own texts, and any other value is shown with its number.
						switch (iFehlerDetail)
						{
							case 0:
								strTemp = DBCode.DBGetText(117, 2, 95, "", "", "", strLanguage);
								break;
							case -1:
								strTemp = DBCode.DBGetText(117, 2, 104, "", "", "", strLanguage);
								break;
							case -2:
								strTemp = DBCode.DBGetText(117, 2, 105, "", "", "", strLanguage);
								break;
							case -3:
								strTemp = DBCode.DBGetText(117, 2, 106, "", "", "", strLanguage);
								break;
							case -100:
								strTemp = DBCode.DBGetText(117, 2, 108, "", "", "", strLanguage);
								break;
							case -200:
								strTemp = DBCode.DBGetText(117, 2, 109, "", "", "", strLanguage);
								break;
							default:
								strTemp = DBCode.DBGetText(117, 2, 107, iFehlerDetail, "", "", strLanguage);
								break;
						}
						return DBCode.DBGetText(117, 2, 52, "", "", "", strLanguage) + " / " + strTemp;

					case Misc.BackOfficeFehlerCode.MengeUngueltig:
						return DBCode.DBGetText(117, 2, 71, "", "", "", strLanguage);

					case Misc.BackOfficeFehlerCode.KeinMandantenpreis:
						return DBCode.DBGetText(117, 2, 75, "", "", "", strLanguage);

					// Codes without their own case show the cached error number.
					default:
						return DBCode.DBGetText(117, 2, 70, m_iFehler, "", "", strLanguage);
				}
			}
			else
			{
				// UNDEFINIERT has its own text and no parameter.
				return DBCode.DBGetText(117, 2, 54, "", "", "", strLanguage);
			}
		}
	}
}
