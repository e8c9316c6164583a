using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.DrareFen
{
	/// <summary>
	/// The native half of the mail-order object: the order header is one record of VSK_BEST (a
	/// DBSatz, empty until an order is loaded); positions (VSP_BEST), texts (VST_BEST, VST_BEPO),
	/// invoices (VSK_RECH, VSP_RECH), delivery notes (VSK_LIEF, VSP_LIEF), credit notes (VSK_GUTS,
	/// VSP_GUTS), marketplace ids (VSAMAZON) and shop customers (VSKUNDEN) are read and written
	/// through DBDatei where they are needed. Positions are numbered with three digits ("001").
	/// </summary>
	partial class AI_VersandBestellung
	{
		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pVerBest);
		public unsafe void kcj()
		{
			Nativ.Freigeben(this.m_pVerBest);
			this.m_pVerBest = null;
		}

		#region Tabellen und Nummern

		/// <summary>
		/// Opens the table with the tag selected; throws when the table cannot be opened.
		/// </summary>
		internal static DBDatei Tabelle(string strTabelle, string strTag)
		{
			DBDatei db = DBSatz.Oeffne(strTabelle);
			if (strTag != null && db.select(strTag) != DBCode.__r4success)
			{
				db.Dispose();
				throw new ApplicationException("Index \"" + strTag + "\" der Datei \"" + strTabelle + "\" fehlt !");
			}
			return db;
		}

		/// <summary>
		/// A number as the key field holds it: digits padded with zeros to the field length, any
		/// other text as given.
		/// </summary>
		internal static string Schluessel(string strNr, int iLen)
		{
			string s = (strNr ?? "").Trim();
			long l;
			if (s.Length > 0 && s.Length < iLen && long.TryParse(s, out l) && l >= 0)
				return s.PadLeft(iLen, '0');
			return s;
		}

		internal static int FeldLaenge(string strTabelle, string strFeld)
		{
			using (DBDatei db = DBSatz.Oeffne(strTabelle))
				return db.GetFeldLen(strFeld);
		}

		internal static string PosNr(int iPos) => iPos.ToString("D3");

		/// <summary>
		/// The records of a table whose key (strTag, made of the fields strFelder) starts with
		/// strSchluessel, in key order.
		/// </summary>
		internal static List<DBSatz> Saetze(string strTabelle, string strTag, string strSchluessel, params string[] strFelder)
		{
			List<DBSatz> l = new List<DBSatz>();
			using (DBDatei db = Tabelle(strTabelle, strTag))
			{
				if (db.HISSeek(strSchluessel, true) == DBCode.__r4success)
				{
					do
						l.Add(DBSatz.Aus(db, strTabelle));
					while (db.HISSkip(1, true) == DBCode.__r4success && !db.eof() && Schluesselwert(db, strFelder).StartsWith(strSchluessel));
				}
			}
			return l;
		}

		private static string Schluesselwert(DBDatei db, string[] strFelder)
		{
			string s = "";
			foreach (string f in strFelder)
				s += db.GetStr(f);
			return s;
		}

		/// <summary>
		/// The next free number of a document table: one above the highest number in the key
		/// field (with a prefix: among the numbers that start with it), padded to the field.
		/// </summary>
		private static string NaechsteNr(string strTabelle, string strFeld, string strPraefix)
		{
			long lMax = 0;
			int iLen;
			using (DBDatei db = DBSatz.Oeffne(strTabelle))
			{
				iLen = db.GetFeldLen(strFeld);
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					string s = db.GetTrim(strFeld);
					long l;
					if (!s.StartsWith(strPraefix) || !long.TryParse(s.Substring(strPraefix.Length), out l))
						continue;
					lMax = Math.Max(lMax, l);
				}
			}
			string strNr = strPraefix + (lMax + 1).ToString().PadLeft(iLen - strPraefix.Length, '0');
			return strNr.Length > iLen ? null : strNr;
		}

		#endregion

		#region Laden

		public unsafe void initUnmanagedPtr(string strBestellNr)
		{
			initUnmanagedPtr();
			if (strBestellNr != null && strBestellNr.Trim().Length > 0)
				load(strBestellNr);
		}
		public unsafe void initUnmanagedPtr()
		{
			this.m_pVerBest = Nativ.Zeiger<CAI_VersandBestellung>(new DBSatz("VSK_BEST"));
		}

		/// <summary>
		/// Loads the order with this number (VSK_BEST, tag VSK_BN); false, and an empty object, when
		/// there is none.
		/// </summary>
		public bool load(string strBestNr)
		{
			initLoad();
			return LadeKopf(Satz, strBestNr);
		}

		internal static bool LadeKopf(DBSatz satz, string strBestNr)
		{
			using (DBDatei db = Tabelle("VSK_BEST", "VSK_BN"))
			{
				if ((strBestNr ?? "").Trim().Length > 0 && db.HISSeek(Schluessel(strBestNr, db.GetFeldLen("BESTNR")), true) == DBCode.__r4success)
				{
					satz.Uebernimm(db);
					return true;
				}
			}
			satz.Leere();
			return false;
		}

		/// <summary>
		/// Loads the order of the invoice strDocNr (VSK_RECH, tag VSK_RN).
		/// </summary>
		public unsafe bool loadWithRechNr(string strDocNr)
		{
			initLoad();
			return LadeUeber(Satz, "VSK_RECH", "VSK_RN", "RECHNR", strDocNr);
		}

		internal static bool LadeUeber(DBSatz satz, string strTabelle, string strTag, string strFeld, string strDocNr)
		{
			string strBestNr = null;
			using (DBDatei db = Tabelle(strTabelle, strTag))
			{
				if ((strDocNr ?? "").Trim().Length > 0 && db.HISSeek(Schluessel(strDocNr, db.GetFeldLen(strFeld)), true) == DBCode.__r4success)
					strBestNr = db.GetTrim("BESTNR");
			}
			if (strBestNr == null)
			{
				satz.Leere();
				return false;
			}
			return LadeKopf(satz, strBestNr);
		}

		public unsafe bool IstPersistent(bool bRefresh)
		{
			DBSatz satz = Satz;
			if (satz == null)
				return false;
			if (bRefresh)
				satz.Aktualisiere();
			return satz.IstGueltig;
		}

		/// <summary>
		/// Closes the tables the managed half keeps open (m_VSK_BEST ...).
		/// </summary>
		public unsafe void closeDateien()
		{
			foreach (DBDatei db in new[] { m_VSK_BEST, m_VSP_BEST, m_VST_BEST, m_VST_BEPO, m_VSK_RECH, m_VSP_RECH, m_VST_RECH, m_VST_REPO, m_VSP_BDZV, m_VSK_LIEF, m_VSP_LIEF, m_VST_LIEF, m_VST_LIPO })
				if (db != null)
					db.Dispose();
			m_VSK_BEST = m_VSP_BEST = m_VST_BEST = m_VST_BEPO = m_VSK_RECH = m_VSP_RECH = m_VST_RECH = m_VST_REPO = m_VSP_BDZV = m_VSK_LIEF = m_VSP_LIEF = m_VST_LIEF = m_VST_LIPO = null;
		}

		/// <summary>
		/// The finalizer's part: releases the lock file and the native object, touching no table.
		/// </summary>
		public unsafe void ExecuteFinalizer()
		{
			delSperren();
			kcj();
		}

		#endregion

		#region Kopffelder

		public unsafe int getStatus(bool bRefresh) => Satz.GetInt("STATUS", bRefresh);
		public unsafe bool getStatusExpo(bool bRefresh) => Satz.GetBool("STATUSEXPO", bRefresh);
		public unsafe bool getNettoRechnungen(bool bRefresh) => Satz.GetBool("NETTORECH", bRefresh);
		public unsafe int getZahlart(bool bRefresh) => Satz.GetInt("ZAHLART", bRefresh);
		/// <summary>
		/// LIEFERADR holds "J" (the code writes J/N) or a logical T.
		/// </summary>
		public unsafe bool getLieferAdr(bool bRefresh) => Satz.GetTrim("LIEFERADR", bRefresh).ToUpperInvariant() == "J" || Satz.GetBool("LIEFERADR", false);
		public unsafe int getVS_Kosten(bool bRefresh) => Satz.GetInt("VS_KOSTEN", bRefresh);
		public unsafe double getVS_Betrag(bool bRefresh) => Satz.GetDouble("VS_BETRAG", bRefresh);
		public unsafe System.DateTime getBestDat(bool bRefresh) => Satz.GetDatum("BESTDAT", bRefresh);
		public unsafe string getPlattform(bool bRefresh) => Satz.GetTrim("PLATTFORM", bRefresh);
		public unsafe string getPlattformStatus(bool bRefresh) => Satz.GetTrim("PLATSTATUS", bRefresh);
		public unsafe string getOriginLabels(bool bRefresh) => Satz.GetTrim("ORIGINLABS", bRefresh);
		public unsafe string getOriginDocuments(bool bRefresh) => Satz.GetTrim("ORIGINDOCS", bRefresh);
		public unsafe string getOriginInvoices(bool bRefresh) => Satz.GetTrim("ORIGININVS", bRefresh);
		public unsafe bool getOnlyOneShipping(bool bRefresh) => Satz.GetBool("ONLYONESHP", bRefresh);
		public unsafe int getHerkunft(bool bRefresh) => Satz.GetInt("HERKUNFT", bRefresh);
		public unsafe bool setStatus(int status, bool bWrite) => Satz.Set("STATUS", status, bWrite);
		public unsafe bool setZahlart(int iZahlart, bool bWrite) => Satz.Set("ZAHLART", iZahlart, bWrite);
		public unsafe bool setStatusExpo(bool bExpo, bool bWrite) => Satz.Set("STATUSEXPO", bExpo, bWrite);
		public unsafe bool setNettoRechnungen(int i0, bool bWrite) => Satz.Set("NETTORECH", i0 != 0, bWrite);
		public unsafe bool setKundNr(string str, bool bWrite) => Satz.Set("KUND_NR", str, bWrite);
		public unsafe bool setIShopID(string str, bool bWrite) => Satz.Set("ISHOPNR", str, bWrite);
		public unsafe bool setPlattform(string str, bool bWrite) => Satz.Set("PLATTFORM", str, bWrite);
		public unsafe bool setPlattformStatus(string strPlattformstatus, bool bWrite) => Satz.Set("PLATSTATUS", strPlattformstatus, bWrite);
		public unsafe bool setBenutz1(string str, bool bWrite) => Satz.Set("BENUTZ1", str, bWrite);
		public unsafe bool setBenutz2(string str, bool bWrite) => Satz.Set("BENUTZ2", str, bWrite);
		public unsafe bool setBenutz3(string str, bool bWrite) => Satz.Set("BENUTZ3", str, bWrite);
		public unsafe bool setBenutz4(string str, bool bWrite) => Satz.Set("BENUTZ4", str, bWrite);

		/// <summary>
		/// The down payment of the order (VSK_BEST.ANZAHLUNG).
		/// </summary>
		public double getAnzahlung() => Satz.GetDouble("ANZAHLUNG", false);

		/// <summary>
		/// The down payment booked on the invoice (VSK_RECH.ANZAHLUNG).
		/// </summary>
		public unsafe double getAnzahlung(string strRechNr)
		{
			DBSatz r = Rechnung(strRechNr);
			return r == null ? 0.0 : r.GetDouble("ANZAHLUNG", false);
		}

		protected void setAnzahlung(string strRechNr, double dAnzahlung) => SetzeRechnung(strRechNr, "ANZAHLUNG", dAnzahlung);
		protected void setRechVS_Kosten(string strRechNr, int iVersKz) => SetzeRechnung(strRechNr, "VS_KOSTEN", iVersKz);
		protected void setRechVS_ArtText(string strRechNr, string strText) => SetzeRechnung(strRechNr, "VS_ARTTEXT", strText);

		/// <summary>
		/// Whether the shop reported the order as paid (VSK_BEST.PAY_PAID, from the import's
		/// iPaymentPaid).
		/// </summary>
		protected bool getZahlungIShop(string strBestNr)
		{
			DBSatz kopf = new DBSatz("VSK_BEST");
			return LadeKopf(kopf, strBestNr) && kopf.GetInt("PAY_PAID", false) > 0;
		}

		private static DBSatz Rechnung(string strRechNr)
		{
			using (DBDatei db = Tabelle("VSK_RECH", "VSK_RN"))
			{
				if ((strRechNr ?? "").Trim().Length > 0 && db.HISSeek(Schluessel(strRechNr, db.GetFeldLen("RECHNR")), true) == DBCode.__r4success)
					return DBSatz.Aus(db, "VSK_RECH");
			}
			return null;
		}

		private static void SetzeRechnung(string strRechNr, string strFeld, object wert)
		{
			DBSatz r = Rechnung(strRechNr);
			if (r != null)
				r.Set(strFeld, wert, true);
		}

		/// <summary>
		/// The article text of a position (VST_BEPO, text type B).
		/// </summary>
		public string getBezeich(string strPos)
		{
			foreach (DBSatz t in Saetze("VST_BEPO", "VST_BEPO", getBestNr() + Schluessel(strPos, 3), "BESTNR", "POS"))
				if (t.GetTrim("TYP", false) == "B")
					return t.GetTrim("TEXT", false);
			return "";
		}

		/// <summary>
		/// The positions of the order (VSP_BEST, tag VSP_BNP), in position order.
		/// </summary>
		private List<DBSatz> Positionen()
		{
			string strBestNr = getBestNr();
			return strBestNr.Trim().Length == 0 ? new List<DBSatz>() : Saetze("VSP_BEST", "VSP_BNP", strBestNr, "BESTNR");
		}

		private DBSatz Position(string strPos)
		{
			string strKey = Schluessel(strPos, 3);
			return Positionen().Find(p => p.GetStr("POS", false) == strKey);
		}

		/// <summary>
		/// Shipped pieces of a position: its quantity once it is shipped or returned (less what came
		/// back), else 0; -1 when there is no such position.
		/// </summary>
		public unsafe int getAnzPosVersandt(int iPos)
		{
			DBSatz p = Position(PosNr(iPos));
			if (p == null)
				return -1;
			int iStatus = p.GetInt("STATUS", false);
			if (iStatus == STATUS_BESTPOS_VERSANDT || iStatus == STATUS_BESTPOS_TEILWEISE_RETOURNIERT || iStatus == STATUS_BESTPOS_RETOURNIERT)
				return p.GetInt("BEST_MENGE", false) - p.GetInt("RETOUR_ANZ", false);
			return 0;
		}

		/// <summary>
		/// The invoices of the order (VSK_RECH where BESTNR is this order), with their label ids
		/// from VS_IDENT (outbound IDENTCODE, return IDENTRET, each with its carrier).
		/// </summary>
		public unsafe MiroRo.DrareFen.AI_VersandBestellung.STRUC_RECH[] getRechnungen(bool bRefresh)
		{
			string strBestNr = getBestNr(bRefresh).Trim();
			List<STRUC_RECH> l = new List<STRUC_RECH>();
			if (strBestNr.Length == 0)
				return l.ToArray();
			using (DBDatei db = DBSatz.Oeffne("VSK_RECH"))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					if (db.GetTrim("BESTNR") != strBestNr)
						continue;
					STRUC_RECH r = new STRUC_RECH();
					r.m_strRechNr = db.GetTrim("RECHNR");
					r.m_strBestNr = strBestNr;
					r.m_iStatus = db.GetInt("STATUS");
					r.m_iRuestStatus = db.GetInt("RUESTATUS");
					r.m_DZVStatus = (DZV_STATUS)db.GetInt("DZV_STATUS");
					r.m_dtRechDatum = Datum(db, "RECHDAT");
					r.m_dtLaufzDatum = Datum(db, "LAUFZDAT");
					r.m_dtFibuDatum = Datum(db, "FIBUDAT");
					r.m_dVSKosten = db.GetDouble("VS_BETRAG");
					r.m_iVSKosten = db.GetInt("VS_KOSTEN");
					l.Add(r);
				}
			}
			foreach (STRUC_RECH r in l)
			{
				foreach (DBSatz id in Saetze("VS_IDENT", "VS_IDREF", "R" + r.m_strRechNr, "REF_TYP", "REFERENZNR"))
				{
					string strId = id.GetTrim("IDENTCODE", false), strRet = id.GetTrim("IDENTRET", false);
					if (strId.Length > 0 && !r.m_slVersandLabelIDs.ContainsKey(strId))
						r.m_slVersandLabelIDs.Add(strId, id.GetTrim("VERSENDER", false));
					if (strRet.Length > 0 && !r.m_slVersandRetourLabelIDs.ContainsKey(strRet))
						r.m_slVersandRetourLabelIDs.Add(strRet, id.GetTrim("VERSENDER", false));
				}
			}
			return l.ToArray();
		}

		// An empty date field is the "not set" DateTime.MaxValue of the records.
		private static DateTime Datum(DBDatei db, string strFeld)
		{
			if (db.GetFeldPos(strFeld) <= 0)
				return DateTime.MaxValue;
			DateTime dt = db.GetDatum(strFeld);
			return dt == DateTime.MinValue ? DateTime.MaxValue : dt;
		}

		#endregion
	}
}
