/*
 * Tests articles of the ARTIKEL table against filter criteria and rebuilds saved criteria from
 * their FILTELEM records. Erzeuge scans every article and Passt combines the criteria; Trifft
 * picks the article values each criterion tests, and Wert compares one value with a criterion,
 * with EinerVon and Enthaelt built on it. Values that live in other tables (memos, EAN codes,
 * branches, clients, shops, stock) come through a Kontext, which reads each table once and keeps
 * it for the whole run, so one Kontext should serve every article of a scan. FilterZustand holds
 * the state one AI_FilterXt object works on.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using HISForm.Tools;
using MiroRo.Artikel;
using TaldeVik;

namespace MiroRo.Filter
{
	/// <summary>
	/// The state of a filter object of the native half: the criteria, how they combine, and for a
	/// saved filter its number (FILTER.ID).
	/// </summary>
	internal sealed class FilterZustand
	{
		/// <summary>
		/// 0 when no saved record was found; AI_FilterXt reads the criteria from FILTELEM only
		/// while this is above zero.
		/// </summary>
		public int ID;
		public bool bOR;
		/// <summary>
		/// Null means not read yet; the Infos property of AI_FilterXt fills it on first use.
		/// </summary>
		public AI_Filter.INFO_STRUCT[] Infos;
		/// <summary>
		/// The FILTER record, or null when the filter is not saved.
		/// </summary>
		public DBSatz Satz;
	}

	/// <summary>
	/// The article filter: criteria (AI_Filter.INFO_STRUCT) tested on the records of ARTIKEL. A
	/// criterion holds a value (int, double, string) or a von/bis list (strVonBisListe,
	/// lVonBisListe, dVonBisListe: m_bAlle no restriction, else the choices m_v*Auswahl or the
	/// range von-bis, an empty bound open; m_bInv turns the result round); an article passes when
	/// all criteria (or with bOR one of them) hold. Saved filters stand in FILTER (ID, ODER) and
	/// FILTELEM, one record per value: ID, INFOTYP, TYP (S/L/D for the three list kinds, I/F/C for
	/// an int, double or text value), KENNUNG (V von, B bis, A one choice, N inverted, W the value),
	/// LFDNR, ATTRIBUT (the value as text) and PROPID (FIL_CUSTPROP's property).
	/// </summary>
	internal static class ArtikelFilter
	{
		/// <summary>
		/// The articles that pass, in the order of ARTIKEL; bAbbruch when the wait window was
		/// cancelled.
		/// </summary>
		public static AI_Filter.FILTER[] Erzeuge(bool bOR, AI_Filter.INFO_STRUCT[] infos, bool bMitSet, bool bShowWaitWindow, IWin32Window rfParentWnd, out bool bAbbruch)
		{
			if (bMitSet)
				throw new NotImplementedException("AI_Filter.erzeugeFilter(bMitSet)");
			bAbbruch = false;
			List<AI_Filter.FILTER> l = new List<AI_Filter.FILTER>();
			// One Kontext for the whole scan, so each side table is read once rather than once per
			// article.
			Kontext k = new Kontext(infos);
			AI_WaitForm wait = null;
			try
			{
				using (DBDatei db = ArtikelTabellen.Oeffne("artikel"))
				{
					if (bShowWaitWindow)
					{
						wait = new AI_WaitForm();
						// Max keeps the range at least 1, so an empty table still gives a range of
						// 0 to 1.
						wait.setRange(0, Math.Max(1, db.recCount()), 1);
						wait.Show(rfParentWnd);
					}
					db.select();
					for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
					{
						if (wait != null)
						{
							wait.stepIt();
							// A cancel stops the scan but does not discard the articles found so
							// far; they are returned with bAbbruch set.
							if (wait.Cancelled)
							{
								bAbbruch = true;
								break;
							}
						}
						DBSatz art = DBSatz.Aus(db, "artikel");
						// Records with an empty internal number are never tested; branch criteria
						// always count here.
						if (art.GetTrim("iartnr", false) != "" && Passt(art, bOR, infos, false, k))
							l.Add(new AI_Filter.FILTER { m_lRecNo = art.SatzNr, m_rfStrIArtNr = art.GetTrim("iartnr", false), m_rfStrArtikNr = art.GetTrim("artikel_nr", false) });
					}
				}
			}
			finally
			{
				// Runs on exceptions too, so the wait window never stays open after the scan.
				if (wait != null)
				{
					wait.Close();
					wait.Dispose();
				}
			}
			return l.ToArray();
		}

		/// <summary>
		/// Whether the article with this internal number passes (false when there is none).
		/// </summary>
		public static bool PasstArtikel(string strIArtNr, bool bOR, AI_Filter.INFO_STRUCT[] infos, bool bIgnoreFil)
		{
			// A blank number gives null without searching, and the result is then false.
			DBSatz art = (strIArtNr ?? "").Trim() == "" ? null : ArtikelTabellen.Erster("artikel", db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr));
			// A new Kontext per call, so a single article test still reads every side table its
			// criteria need.
			return art != null && Passt(art, bOR, infos, bIgnoreFil, new Kontext(infos));
		}

		private static bool Passt(DBSatz art, bool bOR, AI_Filter.INFO_STRUCT[] infos, bool bIgnoreFil, Kontext k)
		{
			// Records whether any criterion was tested at all, which decides the result of an OR
			// filter with nothing to test.
			bool bGeprueft = false;
			foreach (AI_Filter.INFO_STRUCT info in infos ?? new AI_Filter.INFO_STRUCT[0])
			{
				// Only FIL_FILIALE and FIL_FIRMA are left out.
				if (bIgnoreFil && IstFilialKriterium(info.infoTyp))
					continue;
				bool b = Trifft(art, info, k);
				if (bOR && b)
					return true;
				if (!bOR && !b)
					return false;
				bGeprueft = true;
			}
			// AND: every tested criterion held, so true. OR: true only when nothing was tested;
			// for example, bOR with a single FIL_FILIALE criterion and bIgnoreFil set skips it and
			// passes the article.
			return !bOR || !bGeprueft;
		}

		private static bool IstFilialKriterium(AI_Filter.INFO_TYP t) => t == AI_Filter.INFO_TYP.FIL_FILIALE || t == AI_Filter.INFO_TYP.FIL_FIRMA;

		/// <summary>
		/// The article values a criterion tests, as text.
		/// </summary>
		private static bool Trifft(DBSatz art, AI_Filter.INFO_STRUCT info, Kontext k)
		{
			// The article's key into the side tables read by Kontext.
			string strIArtNr = art.GetTrim("iartnr", false);
			switch (info.infoTyp)
			{
				case AI_Filter.INFO_TYP.FIL_HERSTELL: return Wert(info.rfInfo, art.GetStr("lieferant", false));
				case AI_Filter.INFO_TYP.FIL_WARENGRP: return Wert(info.rfInfo, art.GetStr("wargrp", false));
				case AI_Filter.INFO_TYP.FIL_ZIELGRP: return Wert(info.rfInfo, art.GetStr("zielgrp", false));
				case AI_Filter.INFO_TYP.FIL_FARBE: return Wert(info.rfInfo, art.GetStr("farbe", false));
				case AI_Filter.INFO_TYP.FIL_SAISON: return Wert(info.rfInfo, art.GetStr("saison", false));
				case AI_Filter.INFO_TYP.FIL_WEITE: return Wert(info.rfInfo, art.GetStr("weite", false));
				case AI_Filter.INFO_TYP.FIL_MATERIAL: return Wert(info.rfInfo, art.GetStr("material", false));
				case AI_Filter.INFO_TYP.FIL_FORM: return Wert(info.rfInfo, art.GetStr("form", false));
				// Passes when any one of the four signal fields meets the criterion.
				case AI_Filter.INFO_TYP.FIL_SIGNAL: return EinerVon(info.rfInfo, new[] { art.GetStr("kennnr", false), art.GetStr("signal1", false), art.GetStr("signal2", false), art.GetStr("signal3", false) });
				case AI_Filter.INFO_TYP.FIL_PREISKL: return Wert(info.rfInfo, art.GetStr("preisklass", false));
				case AI_Filter.INFO_TYP.FIL_ARTIART: return Wert(info.rfInfo, art.GetStr("art", false));
				case AI_Filter.INFO_TYP.FIL_LIEF: return Wert(info.rfInfo, art.GetStr("bezugnr", false));
				case AI_Filter.INFO_TYP.FIL_FABART: return Wert(info.rfInfo, art.GetStr("lief_nr", false));
				case AI_Filter.INFO_TYP.FIL_FEDAS_KAT: return Wert(info.rfInfo, art.GetStr("fed_kat", false));
				case AI_Filter.INFO_TYP.FIL_FEDAS_ERLEB: return Wert(info.rfInfo, art.GetStr("fed_erleb", false));
				// The first two characters of the goods group, and for FIL_FEDAS_UNTER the first
				// three: "1234" gives "12" and "123"; a shorter group gives "".
				case AI_Filter.INFO_TYP.FIL_FEDAS_HAUPT: return Wert(info.rfInfo, Teil(art.GetStr("wargrp", false), 2));
				case AI_Filter.INFO_TYP.FIL_FEDAS_UNTER: return Wert(info.rfInfo, Teil(art.GetStr("wargrp", false), 3));
				case AI_Filter.INFO_TYP.FIL_EASWARENGRP: return Wert(info.rfInfo, art.GetStr("eas_wargrp", false));
				case AI_Filter.INFO_TYP.FIL_GROESSE: return Wert(info.rfInfo, art.GetStr("groess", false));
				case AI_Filter.INFO_TYP.FIL_EINHEIT: return Wert(info.rfInfo, art.GetStr("einheit", false));
				case AI_Filter.INFO_TYP.FIL_MARKE: return Wert(info.rfInfo, art.GetStr("marke", false));
				case AI_Filter.INFO_TYP.FIL_HERKUNFT: return Wert(info.rfInfo, art.GetStr("herkunft", false));
				case AI_Filter.INFO_TYP.FIL_KATNR: return Wert(info.rfInfo, art.GetStr("kat_nr", false));
				case AI_Filter.INFO_TYP.FIL_LAGERORT: return Wert(info.rfInfo, art.GetStr("lagerort", false));
				case AI_Filter.INFO_TYP.FIL_ARTIKELTYP: return Wert(info.rfInfo, art.GetStr("artik_typ", false));
				case AI_Filter.INFO_TYP.FIL_AUTODISPO: return Wert(info.rfInfo, art.GetStr("autodispo", false));
				// Anything but "1" counts as "0".
				case AI_Filter.INFO_TYP.FIL_NOS_ARTIKEL: return Wert(info.rfInfo, art.GetTrim("nosartikel", false) == "1" ? "1" : "0");
				case AI_Filter.INFO_TYP.FIL_ARTIKELBILD: return Wert(info.rfInfo, art.GetBool("bild", false) ? "1" : "0");
				case AI_Filter.INFO_TYP.FIL_ERFASSZEITRAUM: return Wert(info.rfInfo, art.GetStr("erf_datum", false));
				// Tests whether the description plus the additional text contains the search text.
				case AI_Filter.INFO_TYP.FIL_TEXT: return Enthaelt(info.rfInfo, art.GetStr("bezeich", false) + " " + art.GetStr("zus_text", false));
				case AI_Filter.INFO_TYP.FIL_MERKER: return EinerVon(info.rfInfo, k.Liste("merkele", "ID", strIArtNr));
				case AI_Filter.INFO_TYP.FIL_EANCODE: return EinerVon(info.rfInfo, k.Liste("ean_code", "CODE", strIArtNr));
				case AI_Filter.INFO_TYP.FIL_FILIALE: return EinerVon(info.rfInfo, k.Liste("artdat", "FILIALE", strIArtNr));
				case AI_Filter.INFO_TYP.FIL_MANDANT: return EinerVon(info.rfInfo, k.Liste("manprgr", "MANDANT", strIArtNr));
				case AI_Filter.INFO_TYP.FIL_ISHOPS: return EinerVon(info.rfInfo, k.Liste("ishopart", "ISHOPNR", strIArtNr));
				// Stock is compared as invariant-culture text, so a numeric range such as 0 to 10
				// compares as numbers in Vergleiche.
				case AI_Filter.INFO_TYP.FIL_BESTAND: return Wert(info.rfInfo, k.Bestand(strIArtNr).ToString(CultureInfo.InvariantCulture));
				case AI_Filter.INFO_TYP.FIL_CUSTPROP:
					using (AI_Artikel a = new AI_Artikel(strIArtNr))
						return Wert(info.rfInfo, a.getCustProp(info.PropertyID ?? ""));
				default:
					// Each criterion type without a case here stops the whole test with an
					// exception.
					throw new NotImplementedException("AI_Filter: criterion " + info.infoTyp);
			}
		}
		private static string Teil(string s, int n) => s.Length >= n ? s.Substring(0, n) : "";

		/// <summary>
		/// The values of one field in the article's records of another table, and the article's
		/// stock in the filter's branches; read once per table for a whole run.
		/// </summary>
		private sealed class Kontext
		{
			/// <summary>
			/// Per "table.field": the article key mapped to all values of that field, duplicates
			/// kept.
			/// </summary>
			private readonly Dictionary<string, Dictionary<string, List<string>>> m_Listen = new Dictionary<string, Dictionary<string, List<string>>>();
			private readonly AI_Filter.INFO_STRUCT[] m_Infos;
			/// <summary>
			/// Null until the first stock query, then filled for every article at once.
			/// </summary>
			private Dictionary<string, int> m_Bestand;
			public Kontext(AI_Filter.INFO_STRUCT[] infos)
			{
				m_Infos = infos ?? new AI_Filter.INFO_STRUCT[0];
			}
			private static string Schluessel(string strIArtNr)
			{
				long l;
				// Numeric numbers lose padding and leading zeros, so " 00042" and "42" meet on the
				// key "42"; other text is only trimmed.
				return long.TryParse(strIArtNr.Trim(), out l) ? l.ToString() : strIArtNr.Trim();
			}
			public List<string> Liste(string strTabelle, string strFeld, string strIArtNr)
			{
				string strKey = strTabelle + "." + strFeld;
				Dictionary<string, List<string>> d;
				if (!m_Listen.TryGetValue(strKey, out d))
				{
					d = new Dictionary<string, List<string>>();
					using (DBDatei db = ArtikelTabellen.Oeffne(strTabelle))
					{
						db.select();
						for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
						{
							// Inactive shop entries do not count.
							if (strTabelle == "ishopart" && !db.GetBool("AKTIV"))
								continue;
							string a = Schluessel(db.GetStr("IARTNR"));
							if (!d.ContainsKey(a))
								d[a] = new List<string>();
							d[a].Add(db.GetStr(strFeld));
						}
					}
					m_Listen[strKey] = d;
				}
				List<string> l;
				// An article without records gets an empty list, which is not stored.
				return d.TryGetValue(Schluessel(strIArtNr), out l) ? l : new List<string>();
			}
			/// <summary>
			/// The stock of the article over the filter's branches (all without a branch criterion).
			/// </summary>
			public int Bestand(string strIArtNr)
			{
				if (m_Bestand == null)
				{
					m_Bestand = new Dictionary<string, int>();
					// The number of BGR fields, i.e. the stock columns summed per row.
					int iGr = ArtikelTabellen.AnzahlFelder("artdat", "bgr");
					List<AI_Filter.INFO_STRUCT> fil = new List<AI_Filter.INFO_STRUCT>(m_Infos).FindAll(i => i.infoTyp == AI_Filter.INFO_TYP.FIL_FILIALE);
					using (DBDatei db = ArtikelTabellen.Oeffne("artdat"))
					{
						db.select();
						for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
						{
							string strFil = db.GetStr("FILIALE");
							// TrueForAll over no branch criteria is true, so without one every
							// branch row counts.
							if (!fil.TrueForAll(i => Wert(i.rfInfo, strFil)))
								continue;
							string a = Schluessel(db.GetStr("IARTNR"));
							int n;
							// A missing entry leaves n at 0 for the first row of an article.
							m_Bestand.TryGetValue(a, out n);
							for (int j = 1; j <= iGr; j++)
								n += db.GetInt("BGR" + j);
							m_Bestand[a] = n;
						}
					}
				}
				int iBest;
				// An article without branch rows has stock 0.
				return m_Bestand.TryGetValue(Schluessel(strIArtNr), out iBest) ? iBest : 0;
			}
		}

		/// <summary>
		/// Whether one of the values meets the criterion (an inverted list: none of them).
		/// </summary>
		private static bool EinerVon(object rfInfo, IEnumerable<string> werte)
		{
			// Wert already applies the inversion. Not inverted: true at the first value that meets
			// the list. Inverted: false as soon as a value lies in the list; for example, an
			// inverted list {A} against values B, A is false.
			bool bInv = Invertiert(rfInfo);
			foreach (string s in werte)
				if (Wert(rfInfo, s) != bInv)
					return !bInv;
			// With no value meeting the list, a non-inverted criterion passes only when it is
			// m_bAlle.
			return bInv ? true : Alle(rfInfo);
		}
		private static bool Invertiert(object o)
		{
			AI_Filter.strVonBisListe s = o as AI_Filter.strVonBisListe;
			AI_Filter.lVonBisListe l = o as AI_Filter.lVonBisListe;
			AI_Filter.dVonBisListe d = o as AI_Filter.dVonBisListe;
			// m_bAlle cancels the inversion; values that are not lists are never inverted.
			return s != null ? !s.m_bAlle && s.m_bInv : l != null ? !l.m_bAlle && l.m_bInv : d != null && !d.m_bAlle && d.m_bInv;
		}
		private static bool Alle(object o)
		{
			AI_Filter.strVonBisListe s = o as AI_Filter.strVonBisListe;
			AI_Filter.lVonBisListe l = o as AI_Filter.lVonBisListe;
			AI_Filter.dVonBisListe d = o as AI_Filter.dVonBisListe;
			return s != null ? s.m_bAlle : l != null ? l.m_bAlle : d != null && d.m_bAlle;
		}
		private static bool Enthaelt(object rfInfo, string strText)
		{
			AI_Filter.strVonBisListe v = rfInfo as AI_Filter.strVonBisListe;
			if (v != null && v.m_bAlle)
				return true;
			// The first choice when choices are used, else the von value, or a plain text
			// criterion.
			string strSuche = v != null ? (v.m_bAuswahl && v.m_vstrAuswahl != null && v.m_vstrAuswahl.Length > 0 ? v.m_vstrAuswahl[0] : v.m_strVon) : rfInfo as string;
			// An empty search text is found in every text, so it passes.
			bool b = strText.IndexOf((strSuche ?? "").Trim(), StringComparison.OrdinalIgnoreCase) >= 0;
			return v != null && v.m_bInv ? !b : b;
		}

		private static double? Zahl(string s)
		{
			double d;
			// Invariant culture and no thousands separator: "1.5" is 1.5, "1,5" is no number.
			return double.TryParse((s ?? "").Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : (double?)null;
		}
		/// <summary>
		/// a compared with b: as numbers when both are, else as trimmed text ignoring case.
		/// </summary>
		private static int Vergleiche(string a, string b)
		{
			// "10" against "9" compares as numbers (greater), whereas as text it would sort first;
			// "10" against "A" compares as text.
			double? x = Zahl(a), y = Zahl(b);
			if (x.HasValue && y.HasValue)
				return x.Value.CompareTo(y.Value);
			return string.Compare((a ?? "").Trim(), (b ?? "").Trim(), StringComparison.OrdinalIgnoreCase);
		}
		private static bool Zwischen(string strWert, string strVon, string strBis)
		{
			// An empty bound is open: von "" and bis "50" admit "30". Int and double lists always
			// pass numbers here, so their bounds are never open.
			return ((strVon ?? "").Trim() == "" || Vergleiche(strWert, strVon) >= 0) && ((strBis ?? "").Trim() == "" || Vergleiche(strWert, strBis) <= 0);
		}
		private static string T(double d) => d.ToString(CultureInfo.InvariantCulture);

		/// <summary>
		/// Whether one value meets the criterion.
		/// </summary>
		public static bool Wert(object rfInfo, string strWert)
		{
			AI_Filter.strVonBisListe s = rfInfo as AI_Filter.strVonBisListe;
			if (s != null)
				return s.m_bAlle || (s.m_bAuswahl ? Array.Exists(s.m_vstrAuswahl ?? new string[0], a => Vergleiche(strWert, a) == 0) : Zwischen(strWert, s.m_strVon, s.m_strBis)) != s.m_bInv;
			AI_Filter.lVonBisListe l = rfInfo as AI_Filter.lVonBisListe;
			if (l != null)
				return l.m_bAlle || (l.m_bAuswahl ? Array.Exists(l.m_vlAuswahl ?? new int[0], a => Vergleiche(strWert, a.ToString()) == 0) : Zwischen(strWert, l.m_lVon.ToString(), l.m_lBis.ToString())) != l.m_bInv;
			AI_Filter.dVonBisListe d = rfInfo as AI_Filter.dVonBisListe;
			if (d != null)
				return d.m_bAlle || (d.m_bAuswahl ? Array.Exists(d.m_vdAuswahl ?? new double[0], a => Vergleiche(strWert, T(a)) == 0) : Zwischen(strWert, T(d.m_dVon), T(d.m_dBis))) != d.m_bInv;
			// bool and double are tested before IConvertible, which covers them too; a string
			// criterion lands there and needs a whole-value match, not a contained one.
			if (rfInfo is bool)
				return Vergleiche(strWert, (bool)rfInfo ? "1" : "0") == 0;
			if (rfInfo is double || rfInfo is float)
				return Vergleiche(strWert, T(Convert.ToDouble(rfInfo))) == 0;
			if (rfInfo is IConvertible)
				return Vergleiche(strWert, Convert.ToString(rfInfo, CultureInfo.InvariantCulture)) == 0;
			// A null criterion admits everything; an object of any other type admits nothing.
			return rfInfo == null;
		}

		// Saved filters.
		public static DBSatz FilterSatz(int iID) => ArtikelTabellen.Erster("filter", db => db.GetInt("ID") == iID);

		/// <summary>
		/// The criteria of a saved filter, in the order of their first element.
		/// </summary>
		public static AI_Filter.INFO_STRUCT[] LadeElemente(int iID)
		{
			List<DBSatz> elem = ArtikelTabellen.Alle("filtelem", db => db.GetInt("ID") == iID);
			List<string> reihe = new List<string>();
			Dictionary<string, List<DBSatz>> gruppen = new Dictionary<string, List<DBSatz>>();
			foreach (DBSatz e in elem)
			{
				// infotyp and propid together form the key, so each custom property is its own
				// criterion; reihe keeps the order of first appearance.
				string strKey = e.GetTrim("infotyp", false) + "|" + e.GetTrim("propid", false);
				if (!gruppen.ContainsKey(strKey))
				{
					gruppen[strKey] = new List<DBSatz>();
					reihe.Add(strKey);
				}
				gruppen[strKey].Add(e);
			}
			List<AI_Filter.INFO_STRUCT> l = new List<AI_Filter.INFO_STRUCT>();
			foreach (string strKey in reihe)
			{
				List<DBSatz> g = gruppen[strKey];
				// Sorted by LFDNR, so the choices keep their stored order.
				g.Sort((x, y) => x.GetInt("lfdnr", false).CompareTo(y.GetInt("lfdnr", false)));
				AI_Filter.INFO_STRUCT info = new AI_Filter.INFO_STRUCT();
				info.infoTyp = (AI_Filter.INFO_TYP)g[0].GetInt("infotyp", false);
				info.PropertyID = g[0].GetTrim("propid", false);
				info.rfInfo = Info(g);
				l.Add(info);
			}
			return l.ToArray();
		}
		private static object Info(List<DBSatz> g)
		{
			string strTyp = g[0].GetTrim("typ", false).ToUpperInvariant();
			// The attribute of the first element with this KENNUNG, or null when there is none.
			Func<string, string> wert = k => { DBSatz e = g.Find(x => x.GetTrim("kennung", false).ToUpperInvariant() == k); return e == null ? null : e.GetTrim("attribut", false); };
			List<string> auswahl = g.FindAll(x => x.GetTrim("kennung", false).ToUpperInvariant() == "A").ConvertAll(x => x.GetTrim("attribut", false));
			bool bInv = g.Exists(x => x.GetTrim("kennung", false).ToUpperInvariant() == "N");
			// An N record alone still gives m_bAlle, and then Invertiert and Wert ignore the
			// inversion.
			bool bAlle = wert("V") == null && wert("B") == null && auswahl.Count == 0;
			switch (strTyp)
			{
				case "S":
					return new AI_Filter.strVonBisListe { m_bAlle = bAlle, m_bInv = bInv, m_bAuswahl = auswahl.Count > 0, m_strVon = wert("V") ?? "", m_strBis = wert("B") ?? "", m_vstrAuswahl = auswahl.ToArray() };
				case "L":
					// Attributes that are not numbers become 0, and casting truncates: "3.7" gives
					// 3.
					return new AI_Filter.lVonBisListe { m_bAlle = bAlle, m_bInv = bInv, m_bAuswahl = auswahl.Count > 0, m_lVon = (int)(Zahl(wert("V")) ?? 0), m_lBis = (int)(Zahl(wert("B")) ?? 0), m_vlAuswahl = auswahl.ConvertAll(a => (int)(Zahl(a) ?? 0)).ToArray() };
				case "D":
					return new AI_Filter.dVonBisListe { m_bAlle = bAlle, m_bInv = bInv, m_bAuswahl = auswahl.Count > 0, m_dVon = Zahl(wert("V")) ?? 0, m_dBis = Zahl(wert("B")) ?? 0, m_vdAuswahl = auswahl.ConvertAll(a => Zahl(a) ?? 0).ToArray() };
				case "I":
					return (int)(Zahl(wert("W")) ?? 0);
				case "F":
					return Zahl(wert("W")) ?? 0.0;
				default:
					// Every other TYP, C included, yields the value as text.
					return wert("W") ?? "";
			}
		}

		/// <summary>
		/// The branches of the criteria FIL_FILIALE (the chosen ones, or those of the branch table
		/// that pass); all branches when there is no such criterion.
		/// </summary>
		public static string[] Filialen(AI_Filter.INFO_STRUCT[] infos)
		{
			List<AI_Filter.INFO_STRUCT> fil = new List<AI_Filter.INFO_STRUCT>(infos ?? new AI_Filter.INFO_STRUCT[0]).FindAll(i => i.infoTyp == AI_Filter.INFO_TYP.FIL_FILIALE);
			string[] alle = MiroRo.Basisdaten.AI_Filiale.getStringVector();
			// A branch passes when it meets every FIL_FILIALE criterion.
			return fil.Count == 0 ? alle : Array.FindAll(alle, f => fil.TrueForAll(i => Wert(i.rfInfo, f)));
		}
	}
}
