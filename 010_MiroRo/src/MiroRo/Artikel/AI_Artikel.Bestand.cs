using System;
using System.Collections;
using System.Collections.Generic;
using HisUsr;
using TaldeVik;

namespace MiroRo.Artikel
{
	/// <summary>
	/// The native half of the article: its stock. ARTDAT holds one record per article and branch
	/// (IARTNR, FILIALE) with the stock per size position in BGR1..BGRn and the sales in
	/// VGR1..VGRn; index 0 of a stock array is size position 1. Every correction is logged in
	/// BKORRPRT (IARTNR, FILIALE, DATUM, UHRZEIT "HH:mm:ss", ART, GRUND, GRUND2, BENUTZER,
	/// BEGR1..BEGRn, and the value of the change EKB_SUM, EKN_SUM, VK1_SUM, VK_AKT_SUM):
	/// ART is one of the BKorrArt kinds, BEGR the change, for a manual correction the stock before
	/// (Manuell1) and after (Manuell2), for an outgoing one (Abgang) the amounts taken out. Open
	/// customer selections (LAUFDET without ERL_DATUM) are stock set aside.
	/// </summary>
	partial class AI_Artikel
	{
		private static int AnzahlBestandsGroessen => ArtikelTabellen.AnzahlFelder("artdat", "bgr");

		private DBSatz BestandsSatz(string strFil)
		{
			string strIArtNr = IArtNr;
			return ArtikelTabellen.Erster("artdat", db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr) && DBSatz.GleicheNr(db.GetStr("FILIALE"), strFil));
		}

		/// <summary>
		/// The stock of a branch per size position (zeros when the branch has none).
		/// </summary>
		public unsafe int[] getBestAll(string standortLager)
		{
			return ArtikelTabellen.Groessen(IstPersistent(false) ? BestandsSatz(standortLager) : null, "bgr", AnzahlBestandsGroessen);
		}

		/// <summary>
		/// Sets the stock of a branch (a branch without a record gets one); no log entry.
		/// </summary>
		public unsafe bool setBestand(string strFil, int[] iNeuBest)
		{
			if (!IstPersistent(false) || iNeuBest == null)
				return false;
			DBSatz s = BestandsSatz(strFil);
			bool bNeu = s == null;
			if (bNeu)
			{
				s = new DBSatz("artdat");
				s.Set("iartnr", IArtNr, false);
				s.Set("filiale", ArtikelTabellen.Nr("artdat", "filiale", strFil), false);
			}
			int n = Math.Min(iNeuBest.Length, AnzahlBestandsGroessen);
			for (int i = 0; i < n; i++)
				s.Set("bgr" + (i + 1), iNeuBest[i], false);
			return bNeu ? s.Einfuegen() : s.Schreibe();
		}

		/// <summary>
		/// One BKORRPRT record; the sums value the quantities with the price group of each size.
		/// </summary>
		private bool Protokolliere(string strFil, int[] viMenge, string strGrund, string strGrund2, int iArt, DateTime dt)
		{
			DBSatz p = new DBSatz("bkorrprt");
			p.Set("iartnr", IArtNr, false);
			p.Set("filiale", ArtikelTabellen.Nr("bkorrprt", "filiale", strFil), false);
			p.Set("datum", dt.Date, false);
			p.Set("uhrzeit", dt.ToString("HH:mm:ss"), false);
			p.Set("art", iArt, false);
			p.Set("grund", strGrund ?? "", false);
			p.Set("grund2", strGrund2 ?? "", false);
			p.Set("benutzer", Benutzer(), false);
			double dEKB = 0.0, dEKN = 0.0, dVK1 = 0.0, dVKA = 0.0;
			List<DBSatz> grp = PreisGruppenSaetze(false);
			int n = Math.Min(viMenge.Length, ArtikelTabellen.AnzahlFelder("bkorrprt", "begr"));
			for (int i = 0; i < n; i++)
			{
				p.Set("begr" + (i + 1), viMenge[i], false);
				DBSatz g = GruppeDerGroesse(grp, i + 1);
				if (g == null || viMenge[i] == 0)
					continue;
				dEKB += viMenge[i] * g.GetDouble("ek_preis", false);
				dEKN += viMenge[i] * g.GetDouble("red_skonto", false);
				dVK1 += viMenge[i] * g.GetDouble("vk1", false);
				dVKA += viMenge[i] * AktivWert(g);
			}
			p.Set("ekb_sum", dEKB, false);
			p.Set("ekn_sum", dEKN, false);
			p.Set("vk1_sum", dVK1, false);
			p.Set("vk_akt_sum", dVKA, false);
			return p.Einfuegen();
		}
		/// <summary>
		/// The number of the logged-on user; empty when nobody is logged on.
		/// </summary>
		private static string Benutzer()
		{
			int i = ((USR_User)USR_HisMandant.Exemplar()).GetId();
			return i > 0 ? i.ToString() : "";
		}

		/// <summary>
		/// Adds the change per size to the branch's stock and logs it with the kind iArt (the
		/// BKorrArt kinds) at dt. The two flags no caller sets are not known.
		/// </summary>
		public unsafe bool korrigiereBestandDiff(string strFil, int[] viBestAend, string str1, string str2, int iArt, bool bRefresh, bool bRefresh6, System.DateTime dt)
		{
			if (bRefresh || bRefresh6)
				throw new NotImplementedException("AI_Artikel.korrigiereBestandDiff (flags)");
			if (!IstPersistent(false) || viBestAend == null)
				return false;
			int[] vi = getBestAll(strFil);
			for (int i = 0; i < vi.Length && i < viBestAend.Length; i++)
				vi[i] += viBestAend[i];
			return setBestand(strFil, vi) && Protokolliere(strFil, viBestAend, str1, str2, iArt, dt);
		}

		/// <summary>
		/// Sets the branch's stock to vBestand as a manual correction: logged as the stock before
		/// (BKorrArtManuell1) and after (BKorrArtManuell2).
		/// </summary>
		public unsafe void korrigiereBestand(string standortLager, int[] vBestand, string strGrund, string strRest)
		{
			if (!IstPersistent(false) || vBestand == null)
				return;
			DateTime dt = DateTime.Now;
			int[] viAlt = getBestAll(standortLager);
			if (setBestand(standortLager, vBestand))
			{
				Protokolliere(standortLager, viAlt, strGrund, strRest, BKorrArtManuell1, dt);
				Protokolliere(standortLager, getBestAll(standortLager), strGrund, strRest, BKorrArtManuell2, dt);
			}
		}

		/// <summary>
		/// Sets negative stock to 0 in every branch, each correction logged as BKorrArtMinusBest
		/// (the amount added).
		/// </summary>
		public unsafe bool korrigiereMinusBestand(bool bRefresh)
		{
			if (!IstPersistent(false))
				return false;
			int iGr = AnzahlBestandsGroessen;
			bool bOK = true;
			foreach (DBSatz d in ArtikelTabellen.DesArtikels("artdat", IArtNr))
			{
				int[] vi = ArtikelTabellen.Groessen(d, "bgr", iGr);
				int[] viKorr = Array.ConvertAll(vi, b => b < 0 ? -b : 0);
				if (Array.TrueForAll(viKorr, k => k == 0))
					continue;
				string strFil = d.GetTrim("filiale", false);
				bOK &= korrigiereBestandDiff(strFil, viKorr, "", "", BKorrArtMinusBest, false, false, DateTime.Now);
			}
			return bOK;
		}

		/// <summary>
		/// Stock (BGR) and sales (VGR) of every branch with a record, keyed by the branch number as
		/// an int (011's stock-take reads them so).
		/// </summary>
		public unsafe bool getAllFilBestVerk(out System.Collections.SortedList rfFilBest, out System.Collections.SortedList rfFilVerk, bool bRefresh)
		{
			rfFilBest = new SortedList();
			rfFilVerk = new SortedList();
			if (!IstPersistent(false))
				return false;
			int iBest = AnzahlBestandsGroessen, iVerk = ArtikelTabellen.AnzahlFelder("artdat", "vgr");
			foreach (DBSatz d in ArtikelTabellen.DesArtikels("artdat", IArtNr))
			{
				int iFil = Convert.ToInt32(d.GetTrim("filiale", false));
				rfFilBest[iFil] = ArtikelTabellen.Groessen(d, "bgr", iBest);
				rfFilVerk[iFil] = ArtikelTabellen.Groessen(d, "vgr", iVerk);
			}
			return rfFilBest.Count > 0;
		}

		/// <summary>
		/// The quantities of open customer selections (LAUFDET: MENGE of GROESSE, no ERL_DATUM) per
		/// branch (the number as an int, as 011's stock-take reads them) and size position.
		/// </summary>
		public unsafe void getAuswahlmenge(out System.Collections.SortedList rfFilMenge, bool bRefresh)
		{
			rfFilMenge = new SortedList();
			if (!IstPersistent(false))
				return;
			int iGr = AnzahlBestandsGroessen;
			foreach (DBSatz l in ArtikelTabellen.DesArtikels("laufdet", IArtNr))
			{
				int iPos = l.GetInt("groesse", false);
				if (l.GetDatum("erl_datum", false) != DateTime.MinValue || iPos < 1 || iPos > iGr)
					continue;
				int iFil = Convert.ToInt32(l.GetTrim("filiale", false));
				if (!rfFilMenge.ContainsKey(iFil))
					rfFilMenge[iFil] = new int[iGr];
				((int[])rfFilMenge[iFil])[iPos - 1] += l.GetInt("menge", false);
			}
		}

		/// <summary>
		/// The stock of a branch; bMindern takes the open customer selections off it. Which other
		/// unbooked movements block stock (bUnbearbeitetBlocken) the code does not show.
		/// bKeinEintrag: the branch has no stock record.
		/// </summary>
		public unsafe int[] getVirtuellBestAll(string rfStrFil, bool bMindern, bool bUnbearbeitetBlocken, out bool bKeinEintrag)
		{
			if (bUnbearbeitetBlocken)
				throw new NotImplementedException("AI_Artikel.getVirtuellBestAll(bUnbearbeitetBlocken)");
			bKeinEintrag = !IstPersistent(false) || BestandsSatz(rfStrFil) == null;
			int[] vi = getBestAll(rfStrFil);
			if (bMindern)
			{
				SortedList ausw;
				getAuswahlmenge(out ausw, false);
				foreach (DictionaryEntry e in ausw)
					if (DBSatz.GleicheNr(e.Key.ToString(), rfStrFil))
						for (int i = 0; i < vi.Length; i++)
							vi[i] -= ((int[])e.Value)[i];
			}
			return vi;
		}
		/// <summary>
		/// The virtual stock of each of the branches, by branch number.
		/// </summary>
		public unsafe System.Collections.Generic.SortedList<string, int[]> getVirtuellBestAll(string[] vInPutFils, bool bNurMindern, bool bUnbearbeitetBlocken)
		{
			SortedList<string, int[]> l = new SortedList<string, int[]>();
			foreach (string strFil in vInPutFils ?? new string[0])
			{
				bool bKein;
				if (!l.ContainsKey(strFil.Trim()))
					l.Add(strFil.Trim(), getVirtuellBestAll(strFil, bNurMindern, bUnbearbeitetBlocken, out bKein));
			}
			return l;
		}
		/// <summary>
		/// The virtual stock of the article's stock branches for the shop (ISHOPFIL).
		/// </summary>
		public unsafe System.Collections.Generic.SortedList<string, int[]> getVirtuellBestAll(int iShopID, bool bNurMindern, bool bUnbearbeitetBlocken)
		{
			return getVirtuellBestAll(getIShopBestFil(iShopID, false), bNurMindern, bUnbearbeitetBlocken);
		}
	}
}
