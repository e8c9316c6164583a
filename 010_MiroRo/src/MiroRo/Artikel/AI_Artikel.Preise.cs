using System;
using System.Collections;
using System.Collections.Generic;
using TaldeVik;
using MiroRo.Misc;

namespace MiroRo.Artikel
{
	/// <summary>
	/// The native half of the article: its prices. The price groups of the main price list are
	/// PREISGRP (IARTNR, GRUPPE; the size positions GRVON-GRBIS), those of a client MANPRGR (with
	/// MANDANT); a branch's own prices are FIL_PREI (IARTNR, FILIALE, GRUPPE: VK1-VK3, EVK1-EVK3 in
	/// the branch's currency, PR_AKTIV). The active price is the VK that PR_AKTIV names.
	/// </summary>
	partial class AI_Artikel
	{
		/// <summary>
		/// The price groups of the article, by group, read afresh (each wrapper gets records of its
		/// own): the main client's (MANPRGR), else the main list's (PREISGRP), as 009 reads an
		/// article's size range.
		/// </summary>
		private List<DBSatz> PreisGruppenSaetze(bool bRefresh)
		{
			if (!IstPersistent(false))
				return new List<DBSatz>();
			string strIArtNr = IArtNr, strMandant = Basisdaten.AI_Mandant.getHauptMandant();
			List<DBSatz> l = ArtikelTabellen.Alle("manprgr", db => DBSatz.GleicheNr(db.GetStr("MANDANT"), strMandant) && DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr));
			if (l.Count == 0)
				l = ArtikelTabellen.DesArtikels("preisgrp", strIArtNr);
			l.Sort((x, y) => DBSatz.VergleicheNr(x, y, "gruppe"));
			return l;
		}

		public unsafe int getAnzPreisGrp(bool bRefresh) => getPreisGrp(bRefresh).Length;
		/// <summary>
		/// The article's price groups (kept until the article is loaded again or bRefresh).
		/// </summary>
		public unsafe MiroRo.Artikel.AI_PreisGrp[] getPreisGrp(bool bRefresh)
		{
			if (m_vPreisGrp == null || bRefresh)
			{
				List<DBSatz> l = PreisGruppenSaetze(true);
				DisposeMembers();
				m_vPreisGrp = l.ConvertAll(s => new AI_PreisGrp(s)).ToArray();
			}
			return m_vPreisGrp;
		}
		/// <summary>
		/// The group at this position (0 to getAnzPreisGrp() - 1), as the callers loop over them; an
		/// invalid group when there is none.
		/// </summary>
		public unsafe MiroRo.Artikel.AI_PreisGrp getPreisGrp(int iNr, bool bRefresh)
		{
			List<DBSatz> l = PreisGruppenSaetze(bRefresh);
			return iNr >= 0 && iNr < l.Count ? new AI_PreisGrp(l[iNr]) : new AI_PreisGrp();
		}
		private static DBSatz GruppeDerGroesse(List<DBSatz> l, int iGroesseInGG)
		{
			return l.Find(p => iGroesseInGG >= Math.Max(1, p.GetInt("grvon", false)) && iGroesseInGG <= p.GetInt("grbis", false));
		}
		/// <summary>
		/// The group whose size positions (GRVON-GRBIS) hold the size; an invalid group when none.
		/// </summary>
		public unsafe MiroRo.Artikel.AI_PreisGrp getPreisGrpNachPos(int iGroesseInGG, bool bRefresh)
		{
			DBSatz s = GruppeDerGroesse(PreisGruppenSaetze(bRefresh), iGroesseInGG);
			return s != null ? new AI_PreisGrp(s) : new AI_PreisGrp();
		}
		public unsafe MiroRo.Artikel.AI_PreisGrp getPreisGrpGroe(int iGroesseInGG, bool bRefresh) => getPreisGrpNachPos(iGroesseInGG, bRefresh);
		/// <summary>
		/// The client's group of the size (MANPRGR), else the main list's.
		/// </summary>
		public unsafe MiroRo.Artikel.AI_PreisGrp getPreisGrpGroe(string strMandant, int iGroesseInGG)
		{
			DBSatz s = MandantGruppeDerGroesse(strMandant, iGroesseInGG);
			return s != null ? new AI_PreisGrp(s) : new AI_PreisGrp();
		}
		private DBSatz MandantGruppeDerGroesse(string strMandant, int iGroesseInGG)
		{
			if (!IstPersistent(false))
				return null;
			string strIArtNr = IArtNr;
			List<DBSatz> l = ArtikelTabellen.Alle("manprgr", db => DBSatz.GleicheNr(db.GetStr("MANDANT"), strMandant) && DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr));
			return GruppeDerGroesse(l, iGroesseInGG) ?? GruppeDerGroesse(ArtikelTabellen.DesArtikels("preisgrp", strIArtNr), iGroesseInGG);
		}

		/// <summary>
		/// VK1-VK3 of a group for a branch (its FIL_PREI prices where it has them) and the number
		/// of the active one; 0 and no prices when the article has no such group. The prices are
		/// in the system currency. Dated prices are not held (no table for them is named), so the
		/// date selects nothing.
		/// </summary>
		private int VkPreise(DBSatz grp, string strFil, out string strWaehrung, out double[] vdPreise)
		{
			strWaehrung = AI_Einstellungen.Waehrung;
			if (grp == null)
			{
				vdPreise = new double[0];
				return 0;
			}
			string strIArtNr = IArtNr, strGruppe = grp.GetTrim("gruppe", false);
			DBSatz fil = (strFil ?? "").Trim() == "" ? null : ArtikelTabellen.Erster("fil_prei", db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr)
				&& DBSatz.GleicheNr(db.GetStr("FILIALE"), strFil) && DBSatz.GleicheNr(db.GetStr("GRUPPE"), strGruppe));
			DBSatz s = fil ?? grp;
			vdPreise = new[] { s.GetDouble("vk1", false), s.GetDouble("vk2", false), s.GetDouble("vk3", false) };
			return AI_PreisGrp.getAktivPreisNr(s.GetStr("pr_aktiv", false));
		}
		public unsafe int getVkPreise(string rfStrFil, string rfStrPrGr, System.DateTime dt, out double[] vdPreise)
		{
			string strWaehrung;
			return getVkPreise(rfStrFil, rfStrPrGr, dt, out strWaehrung, out vdPreise);
		}
		public unsafe int getVkPreise(string rfStrFil, int iGroesseInGG, System.DateTime dt, out double[] vdPreise)
		{
			string strWaehrung;
			return getVkPreise(rfStrFil, iGroesseInGG, dt, out strWaehrung, out vdPreise);
		}
		public unsafe int getVkPreise(string rfStrFil, string rfStrPrGr, System.DateTime dt, out string rfStrWaehrung, out double[] vdPreise)
		{
			return VkPreise(PreisGruppenSaetze(false).Find(p => DBSatz.GleicheNr(p.GetStr("gruppe", false), rfStrPrGr)), rfStrFil, out rfStrWaehrung, out vdPreise);
		}
		public unsafe int getVkPreise(string rfStrFil, int iGroesseInGG, System.DateTime dt, out string rfStrWaehrung, out double[] vdPreise)
		{
			return VkPreise(GruppeDerGroesse(PreisGruppenSaetze(false), iGroesseInGG), rfStrFil, out rfStrWaehrung, out vdPreise);
		}
		/// <summary>
		/// The client's prices (MANPRGR, else the main list), in the client currency MWAEHRUNG
		/// where the client's group names one.
		/// </summary>
		public unsafe int getVkPreiseMandant(string rfStrMandant, int iGroesseInGG, System.DateTime dt, out string rfStrWaehrung, out double[] vdPreise)
		{
			DBSatz grp = MandantGruppeDerGroesse(rfStrMandant, iGroesseInGG);
			int i = VkPreise(grp, "", out rfStrWaehrung, out vdPreise);
			if (grp != null && grp.Tabelle == "manprgr" && grp.GetTrim("mwaehrung", false) != "")
				rfStrWaehrung = grp.GetTrim("mwaehrung", false);
			return i;
		}
		/// <summary>
		/// The active price of the article's first group.
		/// </summary>
		public unsafe double getAktivPreis(out string rfStrWaehrung, System.DateTime dt)
		{
			double[] vd;
			List<DBSatz> l = PreisGruppenSaetze(false);
			int i = VkPreise(l.Count > 0 ? l[0] : null, "", out rfStrWaehrung, out vd);
			return i >= 1 && i <= vd.Length ? vd[i - 1] : 0.0;
		}
		public unsafe double getMehrwertSteuerProz(bool bRefresh)
		{
			AI_PreisGrp[] v = getPreisGrp(bRefresh);
			return v.Length > 0 ? v[0].getMwStProz() : 0.0;
		}

		/// <summary>
		/// Markup on the purchase price and margin of the sale price of the first group: the
		/// active VK without VAT against the net purchase price, in percent.
		/// </summary>
		private bool Spanne(out double dVKNetto, out double dEKNetto)
		{
			dVKNetto = dEKNetto = 0.0;
			AI_PreisGrp[] v = getPreisGrp(false);
			if (v.Length == 0)
				return false;
			dVKNetto = v[0].getAktivPreisWert() / (1.0 + v[0].getMwStProz() / 100.0);
			dEKNetto = v[0].getEKNetto(true);
			return true;
		}
		public unsafe double getIstAufschlag(bool bRefresh)
		{
			double vk, ek;
			return Spanne(out vk, out ek) && ek != 0.0 ? Module1.AIRoundFrac((vk - ek) / ek * 100.0, 2) : 0.0;
		}
		public unsafe double getIstAbschlag(bool bRefresh)
		{
			double vk, ek;
			return Spanne(out vk, out ek) && vk != 0.0 ? Module1.AIRoundFrac((vk - ek) / vk * 100.0, 2) : 0.0;
		}

		/// <summary>
		/// Adds a STRUCT_SFilialPreise for each branch price of the article (FIL_PREI) with its
		/// group's prices beside it. A department (str1) is not held, so only "" is taken.
		/// </summary>
		public unsafe bool getFilialPreisArray(System.Collections.ArrayList aFilialPreiseNet, string str1)
		{
			if ((str1 ?? "") != "")
				throw new NotImplementedException("AI_Artikel.getFilialPreisArray(Abteilung)");
			List<DBSatz> grp = PreisGruppenSaetze(false);
			List<DBSatz> l = IstPersistent(false) ? ArtikelTabellen.DesArtikels("fil_prei", IArtNr) : new List<DBSatz>();
			foreach (DBSatz f in l)
			{
				DBSatz g = grp.Find(p => DBSatz.GleicheNr(p.GetStr("gruppe", false), f.GetStr("gruppe", false)));
				STRUCT_SFilialPreise p2 = new STRUCT_SFilialPreise();
				p2.strFil = f.GetTrim("filiale", false);
				p2.iPreisgruppe = f.GetInt("gruppe", false);
				p2.strPreisAktiv = f.GetTrim("pr_aktiv", false);
				p2.strPreisAktivArtikel = g == null ? "" : g.GetTrim("pr_aktiv", false);
				p2.dFilVK1 = f.GetDouble("vk1", false);
				p2.dFilVK2 = f.GetDouble("vk2", false);
				p2.dFilVK3 = f.GetDouble("vk3", false);
				p2.dWaehrVK1 = f.GetDouble("evk1", false);
				p2.dWaehrVK2 = f.GetDouble("evk2", false);
				p2.dWaehrVK3 = f.GetDouble("evk3", false);
				p2.strWaehrung = f.GetTrim("waehrung", false);
				if (g != null)
				{
					p2.dVK1 = g.GetDouble("vk1", false);
					p2.dVK2 = g.GetDouble("vk2", false);
					p2.dVK3 = g.GetDouble("vk3", false);
				}
				aFilialPreiseNet.Add(p2);
			}
			return l.Count > 0;
		}
		/// <summary>
		/// Writes the branch prices of the list (FIL_PREI, one record per branch and group). As a
		/// price change each changed price is also logged in RED_PROT (old and new price and active
		/// price). Gives the number of prices written.
		/// </summary>
		public unsafe int setFilialPreisArray(System.Collections.ArrayList aFilialPreiseNet, bool bAlsPreisaenderung, string str2)
		{
			if ((str2 ?? "") != "")
				throw new NotImplementedException("AI_Artikel.setFilialPreisArray(Abteilung)");
			if (!IstPersistent(false))
				return 0;
			int n = 0;
			List<DBSatz> l = ArtikelTabellen.DesArtikels("fil_prei", IArtNr);
			foreach (STRUCT_SFilialPreise p in aFilialPreiseNet)
			{
				string strFil = ArtikelTabellen.Nr("fil_prei", "filiale", p.strFil);
				string strGruppe = ArtikelTabellen.Nr("fil_prei", "gruppe", p.iPreisgruppe.ToString());
				DBSatz f = l.Find(s => DBSatz.GleicheNr(s.GetStr("filiale", false), strFil) && DBSatz.GleicheNr(s.GetStr("gruppe", false), strGruppe));
				bool bNeu = f == null;
				double dAlt = bNeu ? 0.0 : AktivWert(f);
				string strAktivAlt = bNeu ? "" : f.GetTrim("pr_aktiv", false);
				if (bNeu)
				{
					f = new DBSatz("fil_prei");
					f.Set("iartnr", IArtNr, false);
					f.Set("filiale", strFil, false);
					f.Set("gruppe", strGruppe, false);
				}
				f.Set("vk1", p.dFilVK1, false);
				f.Set("vk2", p.dFilVK2, false);
				f.Set("vk3", p.dFilVK3, false);
				f.Set("evk1", p.dWaehrVK1, false);
				f.Set("evk2", p.dWaehrVK2, false);
				f.Set("evk3", p.dWaehrVK3, false);
				f.Set("pr_aktiv", p.strPreisAktiv ?? "", false);
				f.Set("waehrung", p.strWaehrung ?? "", false);
				if (!(bNeu ? f.Einfuegen() : f.Schreibe()))
					continue;
				n++;
				if (bNeu)
					l.Add(f);
				if (bAlsPreisaenderung && (bNeu || dAlt != AktivWert(f) || strAktivAlt != f.GetTrim("pr_aktiv", false)))
				{
					DBSatz r = new DBSatz("red_prot");
					r.Set("iartnr", IArtNr, false);
					r.Set("filiale", strFil, false);
					r.Set("gruppe", strGruppe, false);
					r.Set("preis_alt", dAlt, false);
					r.Set("preis_neu", AktivWert(f), false);
					r.Set("aktiv_alt", strAktivAlt, false);
					r.Set("aktiv_neu", f.GetTrim("pr_aktiv", false), false);
					r.Set("erf_dat", DateTime.Today, false);
					r.Set("erf_zeit", DateTime.Now.ToString("HH:mm:ss"), false);
					r.Einfuegen();
				}
			}
			return n;
		}
		private static double AktivWert(DBSatz s)
		{
			int i = AI_PreisGrp.getAktivPreisNr(s.GetStr("pr_aktiv", false));
			return s.GetDouble("vk" + i, false);
		}
	}
}
