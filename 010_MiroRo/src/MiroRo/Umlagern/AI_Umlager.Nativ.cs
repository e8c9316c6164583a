using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TaldeVik;

namespace MiroRo.Umlagern
{
	/// <summary>
	/// Transfers between branches: a header in WV_KOPF (IARTNR, VERSCHI_NR, ART, STATUS, VONFIL
	/// sends, ANFIL receives), a position per size in WV_POS (MENGE_SOLL, MENGE_IST), and for
	/// requests (AN, AA, KA) the shipments in WV_ANFOR (MENGE sent on ABDATUM, received on
	/// ANDATUM; sent and not received is "in transit"). A request moves stock when it is
	/// received; a transfer of another kind moves it when it is made, or with confirmation
	/// (bBestaetUml) when it is confirmed. Stock is ARTDAT's (see Bestand).
	/// </summary>
	partial class AI_Umlager
	{
		/// <summary>
		/// The native object: the warehouse whose delivery-note printing this object has locked.
		/// </summary>
		private sealed class LiefDruSperre
		{
			public string Lager;
		}

		public unsafe void jwz()
		{
			Nativ.Freigeben(this.m_pUmlager);
			this.m_pUmlager = null;
		}

		public static string ArtAnforder => "AN";
		public static string StatErldigt => "ER";
		public static string StatTeilErl => "TE";
		public static string ArtAutoAnf => "AA";
		public static string ArtKassAnf => "KA";
		public static string ArtAutoUml => "AU";
		public static string ArtUmlager => "UM";
		public static string ArtKassUml => "KU";
		public static string StatStorn => "ST";
		public static string StatOffen => "  ";
		public static string ArtWarenein => "WE";
		private const string ArtRekla = "RL";
		private const string StatFehler = "FE";

		private static bool IstAnforderung(string strArt)
		{
			strArt = (strArt ?? "").Trim();
			return strArt == ArtAnforder || strArt == ArtAutoAnf || strArt == ArtKassAnf;
		}

		private static string Gr(int iGroesse) => iGroesse.ToString("D2");
		private static string Benutzer => ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId().ToString("D4");

		private static DBSatz Kopf(string strIArtNr, string strVerschiNr)
		{
			return DBSatz.Finde("wv_kopf", s => s.GetTrim("iartnr", false) == (strIArtNr ?? "").Trim() && s.GetTrim("verschi_nr", false) == (strVerschiNr ?? "").Trim());
		}

		/// <summary>
		/// The header of a key IARTNR + VERSCHI_NR as the callers join them.
		/// </summary>
		private static DBSatz Kopf(string strSchluessel)
		{
			strSchluessel = (strSchluessel ?? "").Trim();
			return DBSatz.Finde("wv_kopf", s => s.GetTrim("iartnr", false) + s.GetTrim("verschi_nr", false) == strSchluessel
				|| s.GetStr("iartnr", false) + s.GetTrim("verschi_nr", false) == strSchluessel);
		}

		private static string Schluessel(DBSatz s) => s.GetTrim("iartnr", false) + "|" + s.GetTrim("verschi_nr", false);

		/// <summary>
		/// The records of a position or shipment table by transfer, read once for a run over many
		/// transfers.
		/// </summary>
		private sealed class Zeilen
		{
			private readonly Dictionary<string, List<DBSatz>> m_Zeilen = new Dictionary<string, List<DBSatz>>();
			private readonly string m_strTabelle;
			private readonly bool m_bAlle;

			public Zeilen(string strTabelle, bool bAlle)
			{
				m_strTabelle = strTabelle;
				m_bAlle = bAlle;
				if (bAlle)
					foreach (DBSatz s in Saetze.Alle(strTabelle, null))
					{
						List<DBSatz> l;
						if (!m_Zeilen.TryGetValue(Schluessel(s), out l))
							m_Zeilen.Add(Schluessel(s), l = new List<DBSatz>());
						l.Add(s);
					}
			}

			public List<DBSatz> Von(DBSatz kopf)
			{
				List<DBSatz> l;
				if (m_Zeilen.TryGetValue(Schluessel(kopf), out l))
					return l;
				string strKey = Schluessel(kopf);
				return m_bAlle ? new List<DBSatz>() : Saetze.Alle(m_strTabelle, s => Schluessel(s) == strKey);
			}
		}

		private static List<DBSatz> Positionen(DBSatz kopf) => new Zeilen("wv_pos", false).Von(kopf);
		private static List<DBSatz> Sendungen(DBSatz kopf) => new Zeilen("wv_anfor", false).Von(kopf);

		private static bool Unterwegs(DBSatz sendung) => sendung.GetDatum("abdatum", false) != DateTime.MinValue && sendung.GetDatum("andatum", false) == DateTime.MinValue;

		/// <summary>
		/// Sets the header's status from its positions: done when every position has its
		/// quantity, partly done when some have, else open.
		/// </summary>
		private static bool SetzeStatus(DBSatz kopf)
		{
			List<DBSatz> pos = Positionen(kopf);
			bool bAlle = pos.Count > 0, bEtwas = false;
			foreach (DBSatz p in pos)
			{
				if (p.GetInt("menge_ist", false) < p.GetInt("menge_soll", false))
					bAlle = false;
				if (p.GetInt("menge_ist", false) > 0)
					bEtwas = true;
			}
			kopf.Set("status", bAlle ? StatErldigt : bEtwas ? StatTeilErl : StatOffen, false);
			kopf.Set("lastuser", Benutzer, false);
			return kopf.Schreibe();
		}

		private static DBSatz Position(DBSatz kopf, int iGroesse)
		{
			DBSatz pos = Positionen(kopf).Find(p => p.GetInt("groesse", false) == iGroesse);
			if (pos == null)
			{
				pos = new DBSatz("wv_pos");
				pos.Set("iartnr", kopf.GetTrim("iartnr", false), false);
				pos.Set("verschi_nr", kopf.GetTrim("verschi_nr", false), false);
				pos.Set("groesse", Gr(iGroesse), false);
				pos.Set("erf_dat", DateTime.Today, false);
				pos.Set("erf_zeit", DateTime.Now.ToString("HHmm"), false);
				pos.Set("erf_user", Benutzer, false);
				if (!pos.Einfuegen())
					return null;
			}
			return pos;
		}

		/// <summary>
		/// Moves the quantities (index 0 is size 1) from the sending to the receiving branch.
		/// </summary>
		private static bool BucheBestand(string strIArtNr, string strVonFil, string strAnFil, IList<int> viMengen)
		{
			int[] viMinus = new int[viMengen.Count];
			for (int i = 0; i < viMinus.Length; i++)
				viMinus[i] = -viMengen[i];
			return Bestand.Buche(strIArtNr, strVonFil, viMinus) && Bestand.Buche(strIArtNr, strAnFil, viMengen);
		}

		/// <summary>
		/// Checks the import lines (S_WVImport: branches, article, size, quantity, and for a
		/// transfer the sending branch's stock) and sets m_bOK on each; the good lines are summed
		/// per sending branch, receiving branch and article into the map (key VONFIL|ANFIL|IARTNR,
		/// value the quantities per size). In the partial mode (bPart) the good lines go into the
		/// map even when others fail; otherwise the map stays empty then. Returns the number of
		/// faulty lines; with bMitProtokoll rfStrFehler lists them.
		/// </summary>
		public unsafe int checkAndCompress(bool bUmlagern, System.Collections.ArrayList alImport, out System.Collections.SortedList vMapImport, bool bMap, out string rfStrFehler, bool bMitProtokoll, bool bPart)
		{
			vMapImport = new SortedList();
			rfStrFehler = string.Empty;
			int iGroessen = Bestand.Groessen(), iFehler = 0;
			Dictionary<string, int[]> bedarf = new Dictionary<string, int[]>();
			SortedList map = new SortedList();
			for (int i = 0; i < alImport.Count; i++)
			{
				S_WVImport imp = (S_WVImport)alImport[i];
				string strVon = Saetze.FilialNr(imp.m_rfStrVonFil), strAn = Saetze.FilialNr(imp.m_rfStrAnFil);
				DBSatz artikel = DBSatz.Finde("artikel", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), imp.m_rfStrIartNr));
				string strFehler = null;
				if (strVon == null)
					strFehler = "Filiale " + imp.m_rfStrVonFil + " unbekannt";
				else if (strAn == null)
					strFehler = "Filiale " + imp.m_rfStrAnFil + " unbekannt";
				else if (strVon == strAn)
					strFehler = "Filiale " + strVon + " gibt an sich selbst ab";
				else if (artikel == null)
					strFehler = "Artikel " + imp.m_rfStrIartNr + " unbekannt";
				else if (imp.m_iGrIdx < 1 || imp.m_iGrIdx > iGroessen)
					strFehler = "Größe " + imp.m_iGrIdx + " ungültig";
				else if (imp.m_iMenge <= 0)
					strFehler = "Menge " + imp.m_iMenge + " ungültig";
				else if (bUmlagern)
				{
					string strBedarf = artikel.GetTrim("iartnr", false) + "|" + strVon;
					if (!bedarf.ContainsKey(strBedarf))
						bedarf[strBedarf] = Bestand.Lies(artikel.GetTrim("iartnr", false), strVon);
					bedarf[strBedarf][imp.m_iGrIdx - 1] -= imp.m_iMenge;
					if (bedarf[strBedarf][imp.m_iGrIdx - 1] < 0)
						strFehler = "Bestand in Filiale " + strVon + " zu klein";
				}
				imp.m_bOK = strFehler == null;
				alImport[i] = imp;
				if (!imp.m_bOK)
				{
					iFehler++;
					if (bMitProtokoll)
						rfStrFehler += "Zeile " + (i + 1) + ": " + strFehler + "\r\n";
					continue;
				}
				string strKey = strVon + "|" + strAn + "|" + artikel.GetTrim("iartnr", false);
				if (!map.ContainsKey(strKey))
					map.Add(strKey, new int[iGroessen]);
				((int[])map[strKey])[imp.m_iGrIdx - 1] += imp.m_iMenge;
			}
			if (bMap && (iFehler == 0 || bPart))
				vMapImport = map;
			return iFehler;
		}

		/// <summary>
		/// Makes a transfer (bUmlagern) or request for each entry of a map checkAndCompress made;
		/// returns the number that could not be made (0: all made).
		/// </summary>
		public unsafe int importWarenverschieb(System.Collections.SortedList rfmapImport, out string rfStrFehler, bool bMitProtokoll, bool bUmlagern, bool bLiefDruck, bool bMitBestaetigung)
		{
			rfStrFehler = string.Empty;
			int iFehler = 0;
			foreach (DictionaryEntry e in rfmapImport)
			{
				string[] teile = ((string)e.Key).Split('|');
				string strNr;
				if (!erzeugeWarenverschiebung(teile[2], int.Parse(teile[0]), int.Parse(teile[1]), (int[])e.Value, bUmlagern ? ArtUmlager : ArtAnforder, bLiefDruck, out strNr, true, bMitBestaetigung, DateTime.Now))
				{
					iFehler++;
					if (bMitProtokoll)
						rfStrFehler += string.Format("{0} von {1} an {2} nicht angelegt\r\n", teile[2], teile[0], teile[1]);
				}
			}
			return iFehler;
		}

		/// <summary>
		/// Makes the transfer of the quantities (index 0 is size 1) of the article from iVonFil to
		/// iAnFil with the next transfer number. A request stays open until it is sent and
		/// received; a transfer of another kind is done at once and, with bMitBestand, moves the
		/// stock, unless it waits for confirmation (bBestaetUml). False, with an empty number, for
		/// an unknown branch or article, the same branch twice or no quantity.
		/// </summary>
		public unsafe bool erzeugeWarenverschiebung(string rfStrIartNr, int iVonFil, int iAnFil, int[] lVector, string rfStrWVArt, bool bLiefDruck, out string rfStrVerschienr, bool bMitBestand, bool bBestaetUml, System.DateTime dtJetzt)
		{
			rfStrVerschienr = string.Empty;
			string strVon = Saetze.FilialNr(iVonFil.ToString()), strAn = Saetze.FilialNr(iAnFil.ToString());
			DBSatz artikel = DBSatz.Finde("artikel", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), rfStrIartNr));
			if (strVon == null || strAn == null || strVon == strAn || artikel == null || lVector == null || Saetze.Summe(lVector) <= 0)
				return false;
			string strIArtNr = artikel.GetTrim("iartnr", false);
			bool bAnforderung = IstAnforderung(rfStrWVArt);
			bool bSofort = !bAnforderung && !bBestaetUml;
			DBSatz kopf = new DBSatz("wv_kopf");
			string strNr = Saetze.NaechsteNr("wv_kopf", "verschi_nr");
			kopf.Set("iartnr", strIArtNr, false);
			kopf.Set("verschi_nr", strNr, false);
			kopf.Set("art", (rfStrWVArt ?? "").Trim(), false);
			kopf.Set("status", bSofort ? StatErldigt : StatOffen, false);
			kopf.Set("vonfil", strVon, false);
			kopf.Set("anfil", strAn, false);
			kopf.Set("erf_dat", dtJetzt.Date, false);
			kopf.Set("erf_zeit", dtJetzt.ToString("HHmm"), false);
			kopf.Set("erf_user", Benutzer, false);
			kopf.Set("lastuser", Benutzer, false);
			kopf.Set("lief_druck", bLiefDruck, false);
			if (!kopf.Einfuegen())
				return false;
			for (int i = 0; i < lVector.Length; i++)
			{
				if (lVector[i] <= 0)
					continue;
				DBSatz pos = new DBSatz("wv_pos");
				pos.Set("iartnr", strIArtNr, false);
				pos.Set("verschi_nr", strNr, false);
				pos.Set("groesse", Gr(i + 1), false);
				pos.Set("menge_soll", lVector[i], false);
				pos.Set("menge_ist", bSofort ? lVector[i] : 0, false);
				if (bSofort)
					pos.Set("erledigt", dtJetzt.Date, false);
				pos.Set("erf_dat", dtJetzt.Date, false);
				pos.Set("erf_zeit", dtJetzt.ToString("HHmm"), false);
				pos.Set("erf_user", Benutzer, false);
				pos.Set("lastuser", Benutzer, false);
				if (!pos.Einfuegen())
					return false;
			}
			if (bSofort && bMitBestand && !BucheBestand(strIArtNr, strVon, strAn, lVector))
				return false;
			rfStrVerschienr = strNr;
			return true;
		}

		public unsafe bool erzeugeWarenverschiebung(string rfStrIartNr, int iVonFil, int iAnFil, int[] lVector, string rfStrWVArt, bool bLiefDruck, string* rfStrVerschienr, bool bMitBestand, bool bBestaetUml, System.DateTime dtJetzt)
		{
			string strNr;
			bool b = erzeugeWarenverschiebung(rfStrIartNr, iVonFil, iAnFil, lVector, rfStrWVArt, bLiefDruck, out strNr, bMitBestand, bBestaetUml, dtJetzt);
			if (rfStrVerschienr != null)
				*rfStrVerschienr = strNr;
			return b;
		}

		private static bool ArtPasst(SWVFilter f, string strArt)
		{
			switch (strArt.Trim())
			{
				case "UM": return f.m_bArtUmlager;
				case "AN": return f.m_bArtAnforder;
				case "WE": return f.m_bArtWarenein;
				case ArtRekla: return f.m_bArtRekla;
				case "AU": case "AA": return f.m_bArtAuto;
				case "KU": case "KA": return f.m_bArtKasse;
			}
			return false;
		}

		private static string Datum(DateTime dt) => dt == DateTime.MinValue ? string.Empty : dt.ToString("dd.MM.yyyy");

		/// <summary>
		/// The transfer with its quantities per size (soll, ist, in transit).
		/// </summary>
		private static SVerschiebungen Verschiebung(DBSatz kopf, bool bMitMengen, int iGroessen) => Verschiebung(kopf, bMitMengen, iGroessen, new Zeilen("wv_pos", false), new Zeilen("wv_anfor", false));

		private static SVerschiebungen Verschiebung(DBSatz kopf, bool bMitMengen, int iGroessen, Zeilen positionen, Zeilen sendungen)
		{
			SVerschiebungen v = new SVerschiebungen();
			v.m_strIArtNr = kopf.GetTrim("iartnr", false);
			v.m_strVerSchi_Nr = kopf.GetTrim("verschi_nr", false);
			v.m_strArt = kopf.GetTrim("art", false);
			v.m_strStatus = kopf.GetStr("status", false);
			v.m_strVonFil = kopf.GetTrim("vonfil", false);
			v.m_strNachFil = kopf.GetTrim("anfil", false);
			v.m_strDatum = Datum(kopf.GetDatum("erf_dat", false));
			v.m_strZeit = kopf.GetTrim("erf_zeit", false);
			v.m_strDruckDatum = Datum(kopf.GetDatum("lief_dat", false));
			v.m_strLiefScheinStation = kopf.GetTrim("lief_stati", false);
			v.m_strLiefScheinNr = kopf.GetTrim("lief_nr", false);
			v.m_strDruckDatumRech = Datum(kopf.GetDatum("rech_dat", false));
			v.m_strRechStation = kopf.GetTrim("rech_stati", false);
			v.m_strRechNr = kopf.GetTrim("rech_nr", false);
			v.m_strLastUser = kopf.GetTrim("lastuser", false);
			v.m_strErfUser = kopf.GetTrim("erf_user", false);
			v.m_strRuestID = kopf.GetTrim("ruest_id", false);
			v.m_strBemerkung = kopf.GetTrim("bemerkung", false);
			int[] viSoll = new int[iGroessen], viIst = new int[iGroessen], viUnterwegs = new int[iGroessen];
			foreach (DBSatz p in positionen.Von(kopf))
			{
				int i = p.GetInt("groesse", false) - 1;
				if (i >= 0 && i < iGroessen)
				{
					viSoll[i] += p.GetInt("menge_soll", false);
					viIst[i] += p.GetInt("menge_ist", false);
				}
			}
			DateTime dtErster = DateTime.MaxValue, dtLetzter = DateTime.MinValue;
			foreach (DBSatz s in sendungen.Von(kopf))
			{
				DateTime dtAb = s.GetDatum("abdatum", false);
				if (dtAb == DateTime.MinValue)
					continue;
				if (dtAb < dtErster)
					dtErster = dtAb;
				if (dtAb > dtLetzter)
					dtLetzter = dtAb;
				int i = s.GetInt("groesse", false) - 1;
				if (Unterwegs(s) && i >= 0 && i < iGroessen)
					viUnterwegs[i] += s.GetInt("menge", false);
			}
			// Without a shipment (stock moved when made or picked) the capture date stands in.
			v.m_strErstesAusgangsdatum = dtLetzter == DateTime.MinValue ? v.m_strDatum : Datum(dtErster);
			v.m_strLetztesAusgangsdatum = dtLetzter == DateTime.MinValue ? v.m_strDatum : Datum(dtLetzter);
			v.m_lSum = Saetze.Summe(viSoll);
			if (bMitMengen)
			{
				v.m_vSoll.AddRange(viSoll);
				v.m_vMengen.AddRange(viSoll);
				v.m_vIst.AddRange(viIst);
				v.m_vErledigt.AddRange(viIst);
				v.m_vUnterwegs.AddRange(viUnterwegs);
			}
			return v;
		}

		/// <summary>
		/// The transfers the filter lets through, in the order of the table: kind, status (or in
		/// transit), delivery note printed or not, capture date, branches, delivery-note and
		/// transfer number ranges and article; with bNurBenutzerfilialen only those touching a
		/// branch of the logged-on user.
		/// </summary>
		public unsafe System.Collections.Generic.List<MiroRo.Umlagern.AI_Umlager.SVerschiebungen> getVerschiebungen(MiroRo.Umlagern.AI_Umlager.SWVFilter Filter, bool bMitMengen, bool bNurBenutzerfilialen, bool bRefresh)
		{
			int iGroessen = Bestand.Groessen();
			List<string> benutzerFil = bNurBenutzerfilialen ? new List<string>(((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).getFilialen()) : null;
			List<SVerschiebungen> l = new List<SVerschiebungen>();
			Zeilen positionen = new Zeilen("wv_pos", true), sendungen = new Zeilen("wv_anfor", true);
			foreach (DBSatz kopf in Saetze.Alle("wv_kopf", null))
			{
				if (!ArtPasst(Filter, kopf.GetStr("art", false)))
					continue;
				DateTime dtErf = kopf.GetDatum("erf_dat", false);
				if (dtErf < Filter.m_dtErfVon.Date || dtErf > Filter.m_dtErfBis.Date)
					continue;
				bool bGedruckt = kopf.GetDatum("lief_dat", false) != DateTime.MinValue;
				if (bGedruckt ? !Filter.m_bLiefGedruckt : !Filter.m_bLiefNichtGedruckt)
					continue;
				int iVon = kopf.GetInt("vonfil", false), iAn = kopf.GetInt("anfil", false);
				if ((Filter.m_vlVonFilialen.Count > 0 && !Filter.m_vlVonFilialen.Contains(iVon)) || (Filter.m_vlAnFilialen.Count > 0 && !Filter.m_vlAnFilialen.Contains(iAn)))
					continue;
				if (benutzerFil != null && !benutzerFil.Exists(f => DBSatz.GleicheNr(f, iVon.ToString()) || DBSatz.GleicheNr(f, iAn.ToString())))
					continue;
				string strLiefNr = kopf.GetTrim("lief_nr", false), strNr = kopf.GetTrim("verschi_nr", false);
				if ((Filter.m_strLiefNrVon != "" && string.CompareOrdinal(strLiefNr, Filter.m_strLiefNrVon) < 0) || (Filter.m_strLiefNrBis != "" && string.CompareOrdinal(strLiefNr, Filter.m_strLiefNrBis) > 0)
					|| (Filter.m_strTransNrVon != "" && string.CompareOrdinal(strNr, Filter.m_strTransNrVon) < 0) || (Filter.m_strTransNrBis != "" && string.CompareOrdinal(strNr, Filter.m_strTransNrBis) > 0)
					|| (Filter.m_strIArtNr != "" && !DBSatz.GleicheNr(kopf.GetTrim("iartnr", false), Filter.m_strIArtNr)))
					continue;
				SVerschiebungen v = Verschiebung(kopf, true, iGroessen, positionen, sendungen);
				string strStatus = kopf.GetStr("status", false).PadRight(2).Substring(0, 2);
				bool bStatus = (strStatus == StatOffen && Filter.m_bStatOffen) || (strStatus == StatTeilErl && Filter.m_bStatTeilErl) || (strStatus == StatErldigt && Filter.m_bStatErledigt)
					|| (strStatus == StatStorn && Filter.m_bStatStorn) || (strStatus == StatFehler && Filter.m_bStatFehler) || (Filter.m_bStatUnterwegs && Saetze.Summe(v.m_vUnterwegs) > 0);
				if (!bStatus)
					continue;
				l.Add(bMitMengen ? v : Verschiebung(kopf, false, iGroessen, positionen, sendungen));
			}
			return l;
		}

		/// <summary>
		/// Per size, the pieces of requests the branch has sent that have not arrived yet.
		/// </summary>
		public unsafe System.Collections.Generic.List<int> VersandteAnforderungen(string strIArtNr, string strFiliale, bool bRefresh)
		{
			int[] vi = new int[Bestand.Groessen()];
			foreach (DBSatz kopf in Saetze.Alle("wv_kopf", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr) && DBSatz.GleicheNr(s.GetTrim("vonfil", false), strFiliale) && IstAnforderung(s.GetStr("art", false))))
				foreach (DBSatz s in Sendungen(kopf))
				{
					int i = s.GetInt("groesse", false) - 1;
					if (Unterwegs(s) && i >= 0 && i < vi.Length)
						vi[i] += s.GetInt("menge", false);
				}
			return new List<int>(vi);
		}

		/// <summary>
		/// The same for every branch (by number); a branch with nothing in transit gets null.
		/// </summary>
		public unsafe void VersandteAnforderungen(string strIArtNr, System.Collections.Generic.SortedList<int, System.Collections.Generic.List<int>> vList, bool bRefresh)
		{
			vList.Clear();
			foreach (string strFil in MiroRo.Basisdaten.AI_Filiale.getStringVector())
			{
				int iFil;
				if (!int.TryParse(strFil, out iFil) || vList.ContainsKey(iFil))
					continue;
				List<int> l = VersandteAnforderungen(strIArtNr, strFil, bRefresh);
				vList.Add(iFil, Saetze.Summe(l) > 0 ? l : null);
			}
		}

		/// <summary>
		/// Records that the sending branch shipped iAnz pieces of size iGrPos of the request (with
		/// the control number of the shipment); they are in transit until they arrive.
		/// </summary>
		public unsafe bool versendeAnforderungen(string strIartNr, string strVerschi_Nr, int iGrPos, string strKontrollNr, System.DateTime dtAbDatumZeit, int iAnz, bool bRefresh)
		{
			DBSatz kopf = Kopf(strIartNr, strVerschi_Nr);
			if (kopf == null || !IstAnforderung(kopf.GetStr("art", false)) || kopf.GetStr("status", false) == StatStorn || iGrPos < 1 || iAnz <= 0)
				return false;
			DBSatz s = new DBSatz("wv_anfor");
			s.Set("iartnr", kopf.GetTrim("iartnr", false), false);
			s.Set("verschi_nr", kopf.GetTrim("verschi_nr", false), false);
			s.Set("groesse", Gr(iGrPos), false);
			s.Set("kontrollnr", strKontrollNr ?? "", false);
			s.Set("menge", iAnz, false);
			s.Set("abdatum", dtAbDatumZeit.Date, false);
			s.Set("abzeit", dtAbDatumZeit.ToString("HHmm"), false);
			return s.Einfuegen();
		}

		/// <summary>
		/// Records that iAnz pieces of size iGrPos of the request arrived: the oldest shipments in
		/// transit are marked received, the position's quantity grows, the stock moves from the
		/// sending to the receiving branch and the header's status follows.
		/// </summary>
		public unsafe bool EingangAnforderungen(string strIartNr, string strVerschi_Nr, int iGrPos, string strKontrollNr, System.DateTime dtAnDatumZeit, int iAnz, bool bRefresh)
		{
			DBSatz kopf = Kopf(strIartNr, strVerschi_Nr);
			if (kopf == null || !IstAnforderung(kopf.GetStr("art", false)) || kopf.GetStr("status", false) == StatStorn || iGrPos < 1 || iAnz <= 0)
				return false;
			int iRest = iAnz;
			foreach (DBSatz s in Sendungen(kopf).FindAll(x => Unterwegs(x) && x.GetInt("groesse", false) == iGrPos))
			{
				if (iRest == 0)
					break;
				int iMenge = s.GetInt("menge", false);
				if (iMenge > iRest)
				{
					// the part still in transit stays a shipment of its own
					DBSatz rest = new DBSatz("wv_anfor");
					foreach (string f in new[] { "iartnr", "verschi_nr", "groesse", "kontrollnr", "abdatum", "abzeit" })
						rest.Set(f, f == "abdatum" ? (object)s.GetDatum(f, false) : s.GetTrim(f, false), false);
					rest.Set("menge", iMenge - iRest, false);
					if (!rest.Einfuegen())
						return false;
					s.Set("menge", iRest, false);
					iMenge = iRest;
				}
				s.Set("andatum", dtAnDatumZeit.Date, false);
				s.Set("anzeit", dtAnDatumZeit.ToString("HHmm"), false);
				if (!s.Schreibe())
					return false;
				iRest -= iMenge;
			}
			DBSatz pos = Position(kopf, iGrPos);
			if (pos == null)
				return false;
			int iIst = pos.GetInt("menge_ist", false) + iAnz;
			pos.Set("menge_ist", iIst, false);
			if (iIst >= pos.GetInt("menge_soll", false))
				pos.Set("erledigt", dtAnDatumZeit.Date, false);
			pos.Set("lastuser", Benutzer, false);
			int[] vi = new int[iGrPos];
			vi[iGrPos - 1] = iAnz;
			return pos.Schreibe() && BucheBestand(kopf.GetTrim("iartnr", false), kopf.GetTrim("vonfil", false), kopf.GetTrim("anfil", false), vi) && SetzeStatus(kopf);
		}

		/// <summary>
		/// Books the picked quantities of a request (index 0 is size 1) from the sending to the
		/// receiving branch's stock.
		/// </summary>
		public unsafe bool VerbuchArtdat(string strIArtNr, string strVonFil, string strAnFil, System.Collections.ArrayList alMenge, bool bRefresh)
		{
			if (Saetze.FilialNr(strVonFil) == null || Saetze.FilialNr(strAnFil) == null)
				return false;
			List<int> vi = new List<int>();
			foreach (object o in alMenge)
				vi.Add(Convert.ToInt32(o));
			return BucheBestand(strIArtNr, strVonFil, strAnFil, vi);
		}

		/// <summary>
		/// Confirms the quantities per size of a transfer (SWVIndexMengeNet: size from 1,
		/// quantity): each becomes the position's quantity, the difference to what was booked
		/// moves from the sending to the receiving branch, and the status follows. 1 done, 0 no such
		/// transfer, -1 a table could not be written.
		/// </summary>
		public unsafe int VerbuchBestaet(MiroRo.Umlagern.AI_Umlager.SWVFilDataNet dVonFilResBestUmlageruen, bool bRefresh)
		{
			SWVFilDataNet d = dVonFilResBestUmlageruen;
			DBSatz kopf = Kopf(d.m_strIartNr, d.m_strVerschi_Nr);
			if (kopf == null)
				return 0;
			int iGroessen = Bestand.Groessen();
			int[] viDiff = new int[iGroessen];
			foreach (SWVIndexMengeNet im in d.m_listVIndexMengeNet)
			{
				DBSatz pos = Position(kopf, im.m_iGrIndex);
				if (pos == null)
					return -1;
				if (im.m_iGrIndex >= 1 && im.m_iGrIndex <= iGroessen)
					viDiff[im.m_iGrIndex - 1] += im.m_iMenge - pos.GetInt("menge_ist", false);
				pos.Set("menge_ist", im.m_iMenge, false);
				if (im.m_iMenge > pos.GetInt("menge_soll", false))
					pos.Set("menge_soll", im.m_iMenge, false);
				if (im.m_iMenge >= pos.GetInt("menge_soll", false))
					pos.Set("erledigt", DateTime.Today, false);
				pos.Set("lastuser", Benutzer, false);
				if (!pos.Schreibe())
					return -1;
			}
			return BucheBestand(kopf.GetTrim("iartnr", false), kopf.GetTrim("vonfil", false), kopf.GetTrim("anfil", false), viDiff) && SetzeStatus(kopf) ? 1 : -1;
		}

		/// <summary>
		/// The requests from the sending to the receiving branch (for the article) with pieces in
		/// transit, which the receiving branch can take in. iModus (0 from the one caller) is not
		/// read.
		/// </summary>
		public unsafe System.Collections.Generic.List<MiroRo.Umlagern.AI_Umlager.SVerschiebungen> getAnzunehmendeVerschiebungen(string m_strIArtNr, int iModus, string m_strVonFiliale, string m_strAnFiliale)
		{
			return Anforderungen(m_strIArtNr, m_strVonFiliale, m_strAnFiliale).FindAll(v => Saetze.Summe(v.m_vUnterwegs) > 0);
		}

		/// <summary>
		/// The open requests from the sending to the receiving branch (for the article) with
		/// pieces neither received nor in transit, which the sending branch can ship. iModus (0
		/// from the one caller) is not read.
		/// </summary>
		public unsafe System.Collections.Generic.List<MiroRo.Umlagern.AI_Umlager.SVerschiebungen> getAbzugebendeVerschiebungen(string m_strIArtNr, int iModus, string m_strVonFiliale, string m_strAnFiliale)
		{
			return Anforderungen(m_strIArtNr, m_strVonFiliale, m_strAnFiliale).FindAll(v =>
			{
				for (int i = 0; i < v.m_vSoll.Count; i++)
					if (v.m_vSoll[i] - v.m_vIst[i] - v.m_vUnterwegs[i] > 0)
						return true;
				return false;
			});
		}

		private static List<SVerschiebungen> Anforderungen(string strIArtNr, string strVon, string strAn)
		{
			int iGroessen = Bestand.Groessen();
			List<SVerschiebungen> l = new List<SVerschiebungen>();
			foreach (DBSatz kopf in Saetze.Alle("wv_kopf", s => IstAnforderung(s.GetStr("art", false)) && DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr)
				&& DBSatz.GleicheNr(s.GetTrim("vonfil", false), strVon) && DBSatz.GleicheNr(s.GetTrim("anfil", false), strAn)
				&& s.GetStr("status", false) != StatErldigt && s.GetStr("status", false) != StatStorn))
				l.Add(Verschiebung(kopf, true, iGroessen));
			return l;
		}

		/// <summary>
		/// Sets the remark of the transfer with the key IARTNR + VERSCHI_NR.
		/// </summary>
		public unsafe void setBemerkung(string strSchluessel, string strBemerkung)
		{
			DBSatz kopf = Kopf(strSchluessel);
			if (kopf != null)
				kopf.Set("bemerkung", strBemerkung ?? "", true);
		}

		/// <summary>
		/// Closes an open request (key IARTNR + VERSCHI_NR) by hand; what is not received stays
		/// undelivered. False when there is no such open request.
		/// </summary>
		public unsafe bool erledigeOffeneAnforderung(string strSchluessel)
		{
			DBSatz kopf = Kopf(strSchluessel);
			if (kopf == null || !IstAnforderung(kopf.GetStr("art", false)) || kopf.GetStr("status", false) == StatErldigt || kopf.GetStr("status", false) == StatStorn)
				return false;
			kopf.Set("status", StatErldigt, false);
			kopf.Set("lastuser", Benutzer, false);
			return kopf.Schreibe();
		}

		/// <summary>
		/// The lock of a warehouse's delivery-note printing: a file in the user folder holding the
		/// number of the user who set it.
		/// </summary>
		private static string SperrDatei(string strLager) => DBCode.GetUSER() + "LIEFDRU" + (strLager ?? "").Trim() + ".LCK";

		/// <summary>
		/// Locks the warehouse's delivery-note printing for this object; false when it is locked
		/// already (by another object or user).
		/// </summary>
		public unsafe bool sperreLiefDru(string strLager)
		{
			if (File.Exists(SperrDatei(strLager)))
			{
				LiefDruSperre eigene = Nativ.Objekt<LiefDruSperre>(this.m_pUmlager);
				return eigene != null && eigene.Lager == strLager;
			}
			try
			{
				using (FileStream fs = new FileStream(SperrDatei(strLager), FileMode.CreateNew, FileAccess.Write))
				using (StreamWriter w = new StreamWriter(fs))
					w.Write(((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId().ToString());
			}
			catch (IOException)
			{
				return false;
			}
			jwz();
			this.m_pUmlager = Nativ.Zeiger<CAI_Umlager>(new LiefDruSperre { Lager = strLager });
			return true;
		}

		/// <summary>
		/// The number of the user holding the warehouse's lock; 0 when it is free.
		/// </summary>
		public unsafe int werSperrtLiefDru(string strLager)
		{
			int iWer;
			if (!File.Exists(SperrDatei(strLager)))
				return 0;
			int.TryParse(File.ReadAllText(SperrDatei(strLager)).Trim(), out iWer);
			return iWer;
		}

		public unsafe void entsperreLiefDru()
		{
			LiefDruSperre sperre = Nativ.Objekt<LiefDruSperre>(this.m_pUmlager);
			if (sperre != null)
				File.Delete(SperrDatei(sperre.Lager));
			jwz();
		}

		/// <summary>
		/// Writes the delivery-note (or invoice) lines of the transfers (keys IARTNR + VERSCHI_NR)
		/// into AUSW001 of the emptied temp folder, with the quantities per size: the given ones,
		/// else the positions' (requested for a request, else sent). False when a key names no
		/// transfer.
		/// </summary>
		private static bool SchreibeListe(IDictionary vMengen, bool bLieferschein, bool bErstdruck, out string strTmp)
		{
			strTmp = MiroRo.Drucken.AI_DruckBasis.getTmpDir();
			foreach (string strAlt in Directory.GetFiles(strTmp))
				if (Path.GetFileName(strAlt).StartsWith("AUSW", StringComparison.OrdinalIgnoreCase))
					File.Delete(strAlt);
			Dictionary<string, string> artikelNr = MiroRo.Disposition.DIS_Disposition.ArtikelNummern();
			using (DBDatei ausw = new DBDatei())
			{
				FIELD4INFONet[] felder = { new FIELD4INFONet("VERSCHI_NR", 'C', 12, 0, 0), new FIELD4INFONet("IARTNR", 'C', 6, 0, 0), new FIELD4INFONet("ARTIKEL_NR", 'C', 20, 0, 0),
					new FIELD4INFONet("ART", 'C', 2, 0, 0), new FIELD4INFONet("VONFIL", 'C', 3, 0, 0), new FIELD4INFONet("ANFIL", 'C', 3, 0, 0), new FIELD4INFONet("BELEG_NR", 'C', 12, 0, 0),
					new FIELD4INFONet("DATUM", 'D', 8, 0, 0), new FIELD4INFONet("GROESSE", 'C', 2, 0, 0), new FIELD4INFONet("MENGE", 'N', 6, 0, 0) };
				if (ausw.HISCreate(strTmp + "AUSW001.DBF", felder, false) != DBCode.__r4success)
					return false;
				foreach (DictionaryEntry e in vMengen)
				{
					DBSatz kopf = Kopf((string)e.Key);
					if (kopf == null)
						return false;
					string strFeldNr = bLieferschein ? "lief_nr" : "rech_nr", strFeldDat = bLieferschein ? "lief_dat" : "rech_dat";
					if (kopf.GetTrim(strFeldNr, false) == "" || bErstdruck)
					{
						if (kopf.GetTrim(strFeldNr, false) == "")
							kopf.Set(strFeldNr, Saetze.NaechsteNr("wv_kopf", strFeldNr), false);
						kopf.Set(strFeldDat, DateTime.Today, false);
						if (!bLieferschein)
							kopf.Set("rech_druck", true, false);
						kopf.Set("lastuser", Benutzer, false);
						if (!kopf.Schreibe())
							return false;
					}
					IList<int> vi = (IList<int>)e.Value ?? Verschiebung(kopf, true, Bestand.Groessen()).m_vIst;
					if (e.Value == null && IstAnforderung(kopf.GetStr("art", false)))
						vi = Verschiebung(kopf, true, Bestand.Groessen()).m_vSoll;
					string strArtNr;
					artikelNr.TryGetValue(kopf.GetTrim("iartnr", false), out strArtNr);
					for (int i = 0; i < vi.Count; i++)
					{
						if (vi[i] == 0)
							continue;
						ausw.appendBlank();
						ausw.Put("VERSCHI_NR", kopf.GetTrim("verschi_nr", false));
						ausw.Put("IARTNR", kopf.GetTrim("iartnr", false));
						ausw.Put("ARTIKEL_NR", strArtNr ?? "");
						ausw.Put("ART", kopf.GetTrim("art", false));
						ausw.Put("VONFIL", kopf.GetTrim("vonfil", false));
						ausw.Put("ANFIL", kopf.GetTrim("anfil", false));
						ausw.Put("BELEG_NR", kopf.GetTrim(strFeldNr, false));
						ausw.PutDatum("DATUM", kopf.GetDatum(strFeldDat, false));
						ausw.Put("GROESSE", Gr(i + 1));
						ausw.Put("MENGE", vi[i]);
					}
				}
				ausw.flush();
				ausw.close();
			}
			return true;
		}

		private static IDictionary Schluessel(string[] vVerschieb)
		{
			SortedList l = new SortedList();
			foreach (string s in vVerschieb)
				if (!l.ContainsKey(s))
					l.Add(s, null);
			return l;
		}

		private static IDictionary Mengen(SortedList list)
		{
			SortedList l = new SortedList();
			foreach (DictionaryEntry e in list)
			{
				List<int> vi = new List<int>();
				foreach (object o in (IEnumerable)e.Value)
					vi.Add(Convert.ToInt32(o));
				l.Add(e.Key, vi);
			}
			return l;
		}

		/// <summary>
		/// Prints the delivery notes of the transfers (keys IARTNR + VERSCHI_NR) through the list
		/// strKeyWINDRUCK with the layout, printer and orientation given; a transfer without a
		/// delivery-note number gets the next one, and the first print (bErstdruck) dates it.
		/// iSofort 1 prints at once, 0 shows the preview first.
		/// </summary>
		public unsafe static bool druckeLieferscheine(string strLayout, string strDrucker, string strAusricht, string[] vVerschieb, string strKeyWINDRUCK, bool bErstdruck, int iSofort, bool bRefresh)
		{
			string strTmp;
			return SchreibeListe(Schluessel(vVerschieb), true, bErstdruck, out strTmp)
				&& MiroRo.Drucken.AI_DruckBasis.druckeListe(strKeyWINDRUCK, strLayout, strDrucker, strAusricht, strTmp, iSofort == 0, "Lieferschein");
		}

		/// <summary>
		/// As above, with the layout, printer and orientation stored for the list.
		/// </summary>
		public unsafe static bool druckeLieferscheine(string[] vVerschieb, string strKeyWINDRUCK, bool bErstdruck, int iSofort, bool bRefresh)
		{
			string strTmp;
			return SchreibeListe(Schluessel(vVerschieb), true, bErstdruck, out strTmp)
				&& MiroRo.Drucken.AI_DruckBasis.druckeListe(strKeyWINDRUCK, strTmp, iSofort == 0, "Lieferschein");
		}

		/// <summary>
		/// The delivery notes of picked transfers: list2 holds per key IARTNR + VERSCHI_NR the
		/// picked quantities per size (index 0 is size 1).
		/// </summary>
		public unsafe static bool druckeLieferscheine(string strLayout, string strDrucker, string strFormat, System.Collections.SortedList list2, string strKeyWINDRUCK, int iSofort)
		{
			string strTmp;
			return SchreibeListe(Mengen(list2), true, true, out strTmp)
				&& MiroRo.Drucken.AI_DruckBasis.druckeListe(strKeyWINDRUCK, strLayout, strDrucker, strFormat, strTmp, iSofort == 0, "Lieferschein");
		}

		/// <summary>
		/// Prints the invoices of the transfers (keys IARTNR + VERSCHI_NR) through the list
		/// "WVRechnung" with its stored layout; a transfer without an invoice number gets the next
		/// one. iSofort 1 prints at once, 0 shows the preview first.
		/// </summary>
		public unsafe static bool druckeRechnungen(string[] vVerschieb, int iSofort)
		{
			string strTmp;
			return SchreibeListe(Schluessel(vVerschieb), false, false, out strTmp)
				&& MiroRo.Drucken.AI_DruckBasis.druckeListe("WVRechnung", strTmp, iSofort == 0, "Rechnung");
		}
	}
}
