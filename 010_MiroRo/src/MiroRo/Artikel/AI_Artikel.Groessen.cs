using System;
using System.Collections;
using System.Collections.Generic;
using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Misc;

namespace MiroRo.Artikel
{
	/// <summary>
	/// The native half of the article: its sizes (the size run GROESSEN, the size range of its price
	/// groups), its EAN and ASIN codes, its storage locations (ARTIKEL.LAGERORT and the places per
	/// size in ART_LAGR), fixed assortments (FESTSORT), packing units (ART_VPE) and model family
	/// (articles with the same GRUNDART).
	/// </summary>
	partial class AI_Artikel
	{
		// The size run (GROESSEN, record GG = GROESS).
		private DBSatz Groessenlauf(bool bRefresh)
		{
			int iGG = getGroess(bRefresh);
			return iGG <= 0 ? null : ArtikelTabellen.Erster("groessen", db => db.GetInt("GG") == iGG);
		}
		private static int AnzahlGroessen => ArtikelTabellen.AnzahlFelder("groessen", "gr");

		private string[] GroessenTexte(bool bTrim, bool bRefresh)
		{
			DBSatz gg = Groessenlauf(bRefresh);
			string[] v = new string[AnzahlGroessen];
			for (int i = 0; i < v.Length; i++)
				v[i] = gg == null ? "" : bTrim ? gg.GetTrim("gr" + (i + 1), false) : gg.GetStr("gr" + (i + 1), false);
			return v;
		}
		/// <summary>
		/// The size designations of the article's size run, position 1 at index 0.
		/// </summary>
		public unsafe string[] getGroeBezAll(bool bRefresh) => GroessenTexte(true, bRefresh);
		public unsafe string[] getGroeBezAll(out int[] viLenGroessen, bool bRefresh)
		{
			string[] v = GroessenTexte(true, bRefresh);
			viLenGroessen = Array.ConvertAll(v, s => s.Length);
			return v;
		}
		/// <summary>
		/// The designations as the size run holds them, not trimmed.
		/// </summary>
		public unsafe string[] getGroeBezOrigAll() => GroessenTexte(false, false);
		/// <summary>
		/// The length of each size designation.
		/// </summary>
		public unsafe int[] getGroeLaengen(bool bRefresh) => Array.ConvertAll(GroessenTexte(true, bRefresh), s => s.Length);

		/// <summary>
		/// The position of a size designation in the article's size run (0 when it has none), as
		/// AI_Groessen finds it (flags: ignore case, trim).
		/// </summary>
		public unsafe int getGroePos(string str0, bool bIgnoreCase, bool bTrim)
		{
			if (Groessenlauf(false) == null)
				return 0;
			using (AI_Groessen g = new AI_Groessen(getGroess(false)))
				return g.getGroePos(str0, bIgnoreCase, bTrim);
		}
		/// <summary>
		/// The position of a normalised size designation (flag: ignore case).
		/// </summary>
		public unsafe int getGroeNormPos(string str0, bool bIgnoreCase, bool bRefresh2)
		{
			if (Groessenlauf(false) == null)
				return 0;
			using (AI_Groessen g = new AI_Groessen(getGroess(false)))
				return g.getGroeNormPos(str0, bIgnoreCase);
		}

		/// <summary>
		/// The size range of the article: from the smallest GRANF to the largest GREND of its price
		/// groups; false when it has none.
		/// </summary>
		public unsafe bool getGroeVonBis(out uint riGrAnf, out uint riGrEnd, bool bRefresh)
		{
			riGrAnf = riGrEnd = 0;
			List<DBSatz> l = PreisGruppenSaetze(bRefresh);
			if (l.Count == 0)
				return false;
			int iAnf = int.MaxValue, iEnd = 0;
			foreach (DBSatz s in l)
			{
				iAnf = Math.Min(iAnf, Math.Max(1, s.GetInt("granf", false)));
				iEnd = Math.Max(iEnd, s.GetInt("grend", false));
			}
			riGrAnf = (uint)iAnf;
			riGrEnd = (uint)iEnd;
			return true;
		}
		public unsafe uint getGrVon(bool bRefresh)
		{
			uint a, e;
			getGroeVonBis(out a, out e, bRefresh);
			return a;
		}
		public unsafe uint getGrBis(bool bRefresh)
		{
			uint a, e;
			getGroeVonBis(out a, out e, bRefresh);
			return e;
		}
		private string GroessenText(uint uiPos, bool bRefresh)
		{
			string[] v = GroessenTexte(true, bRefresh);
			return uiPos >= 1 && uiPos <= v.Length ? v[uiPos - 1] : "";
		}
		public unsafe string getGrVonTxt(bool bRefresh) => GroessenText(getGrVon(bRefresh), false);
		public unsafe string getGrBisTxt(bool bRefresh) => GroessenText(getGrBis(bRefresh), false);

		// EAN codes (EAN_CODE) and ASIN codes (ASINCODE): IARTNR, GROESSE, CODE.
		private List<DBSatz> Codes(string strTabelle)
		{
			List<DBSatz> l = IstPersistent(false) ? ArtikelTabellen.DesArtikels(strTabelle, IArtNr) : new List<DBSatz>();
			List<DBSatz> sortiert = new List<DBSatz>(l);
			sortiert.Sort((x, y) => x.GetInt("groesse", false) != y.GetInt("groesse", false) ? x.GetInt("groesse", false).CompareTo(y.GetInt("groesse", false)) : l.IndexOf(x).CompareTo(l.IndexOf(y)));
			return sortiert;
		}
		/// <summary>
		/// The EAN codes of the article by size position (those set on a new article included).
		/// </summary>
		public unsafe string[] getEAN_Codes()
		{
			List<KeyValuePair<int, string>> l = Codes("ean_code").ConvertAll(s => new KeyValuePair<int, string>(s.GetInt("groesse", false), s.GetTrim("code", false)));
			l.AddRange(m_EANOffen);
			return l.FindAll(kv => kv.Value != "").ConvertAll(kv => kv.Value).ToArray();
		}
		public unsafe string[] getASIN_Codes() => Codes("asincode").ConvertAll(s => s.GetTrim("code", false)).FindAll(s => s != "").ToArray();
		/// <summary>
		/// The first EAN code of a size position; empty when it has none.
		/// </summary>
		public unsafe void getEAN_Code(out string sEANCode, int i1)
		{
			sEANCode = "";
			foreach (DBSatz s in Codes("ean_code"))
				if (s.GetInt("groesse", false) == i1 && s.GetTrim("code", false) != "")
				{
					sEANCode = s.GetTrim("code", false);
					return;
				}
			foreach (KeyValuePair<int, string> kv in m_EANOffen)
				if (kv.Key == i1)
				{
					sEANCode = kv.Value;
					return;
				}
		}
		/// <summary>
		/// Adds an EAN code to a size position (a code the position already has is not added
		/// again). An article in the table gets it at once, a new one with insert().
		/// </summary>
		public unsafe bool setEAN_Code(string rfEAN_Code, int iGGPos, bool bWrite)
		{
			string strCode = (rfEAN_Code ?? "").Trim();
			if (strCode == "" || iGGPos < 1)
				return false;
			m_EANOffen.Add(new KeyValuePair<int, string>(iGGPos, strCode));
			return !IstPersistent(false) || SchreibeEANs();
		}
		private bool SchreibeEANs()
		{
			bool bOK = true;
			List<DBSatz> vorhanden = ArtikelTabellen.DesArtikels("ean_code", IArtNr);
			foreach (KeyValuePair<int, string> kv in m_EANOffen)
			{
				if (vorhanden.Exists(s => s.GetInt("groesse", false) == kv.Key && s.GetTrim("code", false) == kv.Value))
					continue;
				DBSatz e = new DBSatz("ean_code");
				e.Set("iartnr", IArtNr, false);
				e.Set("groesse", kv.Key.ToString("D2"), false);
				e.Set("code", kv.Value, false);
				bOK &= e.Einfuegen();
				vorhanden.Add(e);
			}
			m_EANOffen.Clear();
			return bOK;
		}

		// Storage locations.
		private static int[] LagerortLaengen()
		{
			AI_Einstellungen e = new AI_Einstellungen();
			return new[] { e.getLenLagerortFil(), e.getLenLagerortEtage(), e.getLenLagerortGang(), e.getLenLagerortRegal(), e.getLenLagerortFach() };
		}
		/// <summary>
		/// The article's place in the warehouse strLager (a branch): its first place in ART_LAGR
		/// there (LAGERFIL, or FILIALE where that is empty), else its storage location LAGERORT.
		/// </summary>
		public unsafe void getLagerort(string strLager, out string strLagrFil, out string strLagrEtage, out string strLagrGang, out string strLagrRegal, out string strLagrFach)
		{
			DBSatz p = Plaetze().Find(s => DBSatz.GleicheNr(s.GetTrim(s.GetTrim("lagerfil", false) != "" ? "lagerfil" : "filiale", false), strLager));
			if (p == null)
			{
				TeileLagerort(getLagerort(false), out strLagrFil, out strLagrEtage, out strLagrGang, out strLagrRegal, out strLagrFach);
				return;
			}
			strLagrFil = p.GetTrim("filiale", false);
			strLagrEtage = p.GetTrim("etage", false);
			strLagrGang = p.GetTrim("gang", false);
			strLagrRegal = p.GetTrim("regal", false);
			strLagrFach = p.GetTrim("fach", false);
		}
		/// <summary>
		/// Splits a storage location text into branch, floor, aisle, shelf and bin by the lengths
		/// the settings give (all parts empty when no split is set).
		/// </summary>
		private static void TeileLagerort(string strLager, out string strLagrFil, out string strLagrEtage, out string strLagrGang, out string strLagrRegal, out string strLagrFach)
		{
			string[] t = new string[5];
			int iPos = 0;
			int[] len = LagerortLaengen();
			strLager = strLager ?? "";
			for (int i = 0; i < 5; i++)
			{
				int n = Math.Max(0, Math.Min(len[i], strLager.Length - iPos));
				t[i] = n > 0 ? strLager.Substring(iPos, n).Trim() : "";
				iPos += Math.Max(0, len[i]);
			}
			strLagrFil = t[0];
			strLagrEtage = t[1];
			strLagrGang = t[2];
			strLagrRegal = t[3];
			strLagrFach = t[4];
		}
		/// <summary>
		/// The article's storage location (LAGERORT) split into its parts; false when it has none.
		/// </summary>
		public unsafe bool getLagerort(out string strFiliale, out string strEtage, out string strGang, out string strRegal, out string strFach)
		{
			string s = getLagerort(false);
			TeileLagerort(s, out strFiliale, out strEtage, out strGang, out strRegal, out strFach);
			return s != "";
		}

		// Places per size (ART_LAGR: IARTNR, FILIALE, ETAGE, GANG, REGAL, FACH, GROESSE, MENGE,
		// LAGERFIL, ERFDAT, ERFZEIT).
		private static bool GleicherOrt(DBSatz s, string fil, string etage, string gang, string regal, string fach)
		{
			return s.GetTrim("filiale", false) == (fil ?? "").Trim() && s.GetTrim("etage", false) == (etage ?? "").Trim() && s.GetTrim("gang", false) == (gang ?? "").Trim()
				&& s.GetTrim("regal", false) == (regal ?? "").Trim() && s.GetTrim("fach", false) == (fach ?? "").Trim();
		}
		private List<DBSatz> Plaetze() => IstPersistent(false) ? ArtikelTabellen.DesArtikels("art_lagr", IArtNr) : new List<DBSatz>();
		/// <summary>
		/// The places of one size position with their quantity, and the quantity of the place over
		/// all sizes.
		/// </summary>
		public unsafe MiroRo.Artikel.AI_Artikel.STRUCT_Lagerort[] getLagerorte(int iGrPos, bool bRefresh)
		{
			List<DBSatz> alle = Plaetze();
			List<STRUCT_Lagerort> l = new List<STRUCT_Lagerort>();
			foreach (DBSatz s in alle)
			{
				if (s.GetInt("groesse", false) != iGrPos)
					continue;
				STRUCT_Lagerort o = new STRUCT_Lagerort();
				o.strFiliale = s.GetTrim("filiale", false);
				o.strEtage = s.GetTrim("etage", false);
				o.strGang = s.GetTrim("gang", false);
				o.strRegal = s.GetTrim("regal", false);
				o.strFach = s.GetTrim("fach", false);
				o.strLagerFil = s.GetTrim("lagerfil", false);
				o.iMengeProGr = s.GetInt("menge", false);
				foreach (DBSatz t in alle)
					if (GleicherOrt(t, o.strFiliale, o.strEtage, o.strGang, o.strRegal, o.strFach))
						o.iMengeSum += t.GetInt("menge", false);
				DateTime dt = s.GetDatum("erfdat", false);
				TimeSpan ts;
				if (dt != DateTime.MinValue && TimeSpan.TryParse(s.GetTrim("erfzeit", false), out ts))
					dt = dt.Add(ts);
				o.dtErfDatZeit = dt;
				l.Add(o);
			}
			return l.ToArray();
		}
		/// <summary>
		/// The distinct places of the article, each as the parts joined as LAGERORT holds them.
		/// </summary>
		public unsafe string[] getLagerorte(bool bRefresh)
		{
			int[] len = LagerortLaengen();
			List<string> l = new List<string>();
			foreach (DBSatz s in Plaetze())
			{
				string[] t = { s.GetTrim("filiale", false), s.GetTrim("etage", false), s.GetTrim("gang", false), s.GetTrim("regal", false), s.GetTrim("fach", false) };
				string str = "";
				for (int i = 0; i < 5; i++)
					str += len[i] > 0 ? t[i].PadRight(len[i]).Substring(0, len[i]) : t[i];
				if (!l.Contains(str))
					l.Add(str);
			}
			return l.ToArray();
		}
		/// <summary>
		/// Changes the quantity of a size position at a place by iPlusMinus (a new place starts at
		/// 0); the article must stand in the table.
		/// </summary>
		public unsafe bool setLagerort(MiroRo.Artikel.AI_Artikel.STRUCT_Lagerort lOrt, int iGrPos, int iPlusMinus, bool bWrite)
		{
			if (!IstPersistent(false))
				return false;
			DBSatz s = Plaetze().Find(p => p.GetInt("groesse", false) == iGrPos && GleicherOrt(p, lOrt.strFiliale, lOrt.strEtage, lOrt.strGang, lOrt.strRegal, lOrt.strFach));
			if (s != null)
				return s.Set("menge", s.GetInt("menge", false) + iPlusMinus, true);
			DateTime dt = lOrt.dtErfDatZeit == DateTime.MinValue ? DateTime.Now : lOrt.dtErfDatZeit;
			s = new DBSatz("art_lagr");
			s.Set("iartnr", IArtNr, false);
			s.Set("filiale", (lOrt.strFiliale ?? "").Trim(), false);
			s.Set("etage", (lOrt.strEtage ?? "").Trim(), false);
			s.Set("gang", (lOrt.strGang ?? "").Trim(), false);
			s.Set("regal", (lOrt.strRegal ?? "").Trim(), false);
			s.Set("fach", (lOrt.strFach ?? "").Trim(), false);
			s.Set("lagerfil", (lOrt.strLagerFil ?? "").Trim(), false);
			s.Set("groesse", iGrPos, false);
			s.Set("menge", iPlusMinus, false);
			s.Set("erfdat", dt.Date, false);
			s.Set("erfzeit", dt.ToString("HH:mm:ss"), false);
			return s.Einfuegen();
		}
		public unsafe bool setLagerort(string strFiliale, string strEtage, string strGang, string strRegal, string strFach, int iGrPos, int iPlusMinus, bool bWrite)
		{
			STRUCT_Lagerort o = new STRUCT_Lagerort { strFiliale = strFiliale, strEtage = strEtage, strGang = strGang, strRegal = strRegal, strFach = strFach };
			return setLagerort(o, iGrPos, iPlusMinus, bWrite);
		}

		// Fixed assortments (FESTSORT: IARTNR, NR, AKTIV, BEZ, EAN, MINDEST, GR1..GRn quantities
		// per size position).
		private List<DBSatz> FestSortimente()
		{
			List<DBSatz> l = IstPersistent(false) ? ArtikelTabellen.DesArtikels("festsort", IArtNr) : new List<DBSatz>();
			l.Sort((x, y) => x.GetInt("nr", false).CompareTo(y.GetInt("nr", false)));
			return l;
		}
		/// <summary>
		/// Adds the article's fixed assortments (STRUCT_ArtikelFestSorti: quantities per size
		/// position in aFestSorti, the article's EAN code of each of those positions in aFestEANs)
		/// and gives their number.
		/// </summary>
		public unsafe int getFestSorti(System.Collections.ArrayList FestSorti, bool bRefresh)
		{
			int n = ArtikelTabellen.AnzahlFelder("festsort", "gr");
			List<DBSatz> l = FestSortimente();
			foreach (DBSatz s in l)
			{
				STRUCT_ArtikelFestSorti f = new STRUCT_ArtikelFestSorti();
				f.bAktiv = s.GetBool("aktiv", false);
				f.iNr = s.GetInt("nr", false);
				f.iMenge = s.GetInt("mindest", false);
				f.strBez = s.GetTrim("bez", false);
				f.strEAN = s.GetTrim("ean", false);
				f.aFestSorti = new ArrayList();
				f.aFestEANs = new ArrayList();
				for (int i = 1; i <= n; i++)
				{
					string strEAN;
					f.aFestSorti.Add(s.GetInt("gr" + i, false));
					getEAN_Code(out strEAN, i);
					f.aFestEANs.Add(strEAN);
				}
				FestSorti.Add(f);
			}
			return l.Count;
		}
		/// <summary>
		/// Replaces the article's fixed assortments by those of the list.
		/// </summary>
		public unsafe bool setFestSorti(System.Collections.ArrayList aFestSorti, bool bWrite)
		{
			if (!IstPersistent(false))
				return false;
			bool bOK = true;
			foreach (DBSatz alt in FestSortimente())
				bOK &= alt.Loesche();
			foreach (STRUCT_ArtikelFestSorti f in aFestSorti)
			{
				DBSatz s = new DBSatz("festsort");
				s.Set("iartnr", IArtNr, false);
				s.Set("nr", f.iNr, false);
				s.Set("aktiv", f.bAktiv, false);
				s.Set("bez", f.strBez ?? "", false);
				s.Set("ean", f.strEAN ?? "", false);
				s.Set("mindest", f.iMenge, false);
				if (f.aFestSorti != null)
					for (int i = 0; i < f.aFestSorti.Count; i++)
						s.Set("gr" + (i + 1), Convert.ToInt32(f.aFestSorti[i]), false);
				bOK &= s.Einfuegen();
			}
			return bOK;
		}
		/// <summary>
		/// The packing unit: the minimum quantity of the article (ART_VPE.MENGE, null without a
		/// record), per size position (ART_VPE.GR1..GRn) and per fixed assortment
		/// (FESTSORT.MINDEST); false when the article has none of them.
		/// </summary>
		public unsafe bool getVPE(out object MindestAnzGesamt, out int[] MindestAnzGroesse, out int[] MindestAnzSorti)
		{
			DBSatz vpe = IstPersistent(false) ? ArtikelTabellen.DesArtikels("art_vpe", IArtNr).Find(s => true) : null;
			MindestAnzGesamt = vpe == null ? null : (object)vpe.GetInt("menge", false);
			MindestAnzGroesse = vpe == null ? new int[0] : ArtikelTabellen.Groessen(vpe, "gr", ArtikelTabellen.AnzahlFelder("art_vpe", "gr"));
			List<DBSatz> sorti = FestSortimente();
			MindestAnzSorti = sorti.ConvertAll(s => s.GetInt("mindest", false)).ToArray();
			return vpe != null || sorti.Count > 0;
		}

		// The model family: the articles with the same GRUNDART.
		private List<DBSatz> Familie()
		{
			string strGrundArt = getGrundArt(false);
			if (strGrundArt == "")
				return IstPersistent(false) ? new List<DBSatz> { Satz } : new List<DBSatz>();
			return ArtikelTabellen.Alle("artikel", db => db.GetTrim("GRUNDART") == strGrundArt);
		}
		private static STRUCT_Modellfamilie Mitglied(DBSatz art, string strFil, int[] viBestand, uint uiAnf, uint uiEnd)
		{
			STRUCT_Modellfamilie m = new STRUCT_Modellfamilie();
			m.strIArtNr = art.GetTrim("iartnr", false);
			m.strArtikelNr = art.GetTrim("artikel_nr", false);
			m.strFabArtNr = art.GetTrim("lief_nr", false);
			m.strFil = strFil;
			m.uiGrAnf = uiAnf;
			m.uiGrEnd = uiEnd;
			m.vSorti = new ArrayList();
			for (uint i = Math.Max(1, uiAnf); i <= uiEnd && i <= viBestand.Length; i++)
			{
				m.vSorti.Add(viBestand[i - 1]);
				m.lSumme += viBestand[i - 1];
			}
			return m;
		}
		/// <summary>
		/// Adds one entry per family article and branch with stock (vSorti: stock per size of the
		/// article's size range) and gives their number.
		/// </summary>
		public unsafe int getModellFamilieBestand(System.Collections.ArrayList arRetFamilie)
		{
			int n = 0, iGr = AnzahlBestandsGroessen;
			foreach (DBSatz art in Familie())
			{
				using (AI_Artikel a = new AI_Artikel(art.GetTrim("iartnr", false)))
				{
					uint uiAnf, uiEnd;
					a.getGroeVonBis(out uiAnf, out uiEnd, false);
					foreach (DBSatz d in ArtikelTabellen.DesArtikels("artdat", art.GetTrim("iartnr", false)))
					{
						STRUCT_Modellfamilie m = Mitglied(art, d.GetTrim("filiale", false), ArtikelTabellen.Groessen(d, "bgr", iGr), uiAnf, uiEnd);
						if (m.lSumme > 0)
						{
							arRetFamilie.Add(m);
							n++;
						}
					}
				}
			}
			return n;
		}
		/// <summary>
		/// Adds one entry per family article, stock or not (vSorti: stock over all branches per
		/// size of its size range).
		/// </summary>
		public unsafe void getModellFamilieEinsatz(System.Collections.ArrayList arRetFamilie)
		{
			int iGr = AnzahlBestandsGroessen;
			foreach (DBSatz art in Familie())
			{
				using (AI_Artikel a = new AI_Artikel(art.GetTrim("iartnr", false)))
				{
					uint uiAnf, uiEnd;
					a.getGroeVonBis(out uiAnf, out uiEnd, false);
					int[] vi = new int[iGr];
					foreach (DBSatz d in ArtikelTabellen.DesArtikels("artdat", art.GetTrim("iartnr", false)))
					{
						int[] b = ArtikelTabellen.Groessen(d, "bgr", iGr);
						for (int i = 0; i < iGr; i++)
							vi[i] += b[i];
					}
					arRetFamilie.Add(Mitglied(art, "", vi, uiAnf, uiEnd));
				}
			}
		}
	}
}
