using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using TaldeVik;
using MiroRo.Basisdaten;
using MiroRo.Misc;

namespace MiroRo.Artikel
{
	/// <summary>
	/// The native half of the article: one record of ARTIKEL (fields as 012's CTaldeVik_Artikel
	/// names them), its texts in ART_TXT2 (ART = kind, POS = line), its EAN codes in EAN_CODE and
	/// ASIN codes in ASINCODE (IARTNR, GROESSE = size position, CODE), its sizes from the size run
	/// GROESSEN (GG = ARTIKEL.GROESS) and its size range from its price groups (GRANF/GREND).
	/// Texts and codes set on an article not yet inserted wait for insert().
	/// </summary>
	partial class AI_Artikel
	{
		// Kinds of ART_TXT2 texts: 1-15 are the user texts.
		private const int TextFarbe = 16, TextMaterial = 17, TextForm = 18, TextWeite = 19, TextIntern = 20, TextDeklaration = 21, TextKatalog = 22;

		private readonly SortedDictionary<int, string> m_TexteOffen = new SortedDictionary<int, string>();
		private readonly List<KeyValuePair<int, string>> m_EANOffen = new List<KeyValuePair<int, string>>();

		private unsafe DBSatz Satz => Nativ.Objekt<DBSatz>(this.m_pArtikel);
		private string IArtNr => Satz.GetTrim("iartnr", false);

		public unsafe AI_Artikel()
		{
			this.m_pArtikel = Nativ.Zeiger<CAI_Artikel>(new DBSatz("artikel"));
		}
		/// <summary>
		/// The article with this internal number (invalid when there is none).
		/// </summary>
		public AI_Artikel(string strIArtNr) : this()
		{
			loadWithIArtNr(strIArtNr);
		}
		/// <summary>
		/// The article with this internal number (ADM true, as 011 calls it) or article number.
		/// </summary>
		public AI_Artikel(string strNr, bool ADM) : this()
		{
			if (ADM)
				loadWithIArtNr(strNr);
			else
				loadWithArtikel_Nr(strNr);
		}
		public unsafe void ReleaseNativeResources()
		{
			DisposeMembers();
			Nativ.Freigeben(this.m_pArtikel);
			this.m_pArtikel = null;
		}

		/// <summary>
		/// Points the wrapper at the record (null: an empty new article) and drops what was cached
		/// or waiting for the old one; true when there is a record.
		/// </summary>
		private unsafe bool Lade(DBSatz satz)
		{
			DisposeMembers();
			m_TexteOffen.Clear();
			m_EANOffen.Clear();
			Nativ.Freigeben(this.m_pArtikel);
			this.m_pArtikel = Nativ.Zeiger<CAI_Artikel>(satz ?? new DBSatz("artikel"));
			return satz != null;
		}

		private static bool GleicheArtNr(string a, string b) => DBCode.fabtrim(a ?? "").Trim() == DBCode.fabtrim(b ?? "").Trim();

		public unsafe bool loadWithIArtNr(string strIArtNr)
		{
			if ((strIArtNr ?? "").Trim() == "")
				return Lade(null);
			bool b = Lade(ArtikelTabellen.Erster("artikel", db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr)));
			// a side article (000000) has no record: it keeps its number
			return b || !IstNebenArtikelNr(strIArtNr.Trim()) ? b : Satz.Set("iartnr", strIArtNr.Trim(), false);
		}
		public unsafe bool loadWithIArtNr(int iArtNr) => loadWithIArtNr(iArtNr.ToString());
		/// <summary>
		/// By article number, with or without the mask's separators.
		/// </summary>
		public unsafe bool loadWithArtikel_Nr(string str)
		{
			if (DBCode.fabtrim(str ?? "").Trim() == "")
				return Lade(null);
			return Lade(ArtikelTabellen.Erster("artikel", db => GleicheArtNr(db.GetStr("ARTIKEL_NR"), str)));
		}
		public unsafe bool loadWithKatNr(string str0)
		{
			if (DBCode.fabtrim(str0 ?? "").Trim() == "")
				return Lade(null);
			return Lade(ArtikelTabellen.Erster("artikel", db => GleicheArtNr(db.GetStr("KAT_NR"), str0)));
		}
		/// <summary>
		/// By the maker's designation (BEZEICH), ignoring case.
		/// </summary>
		public unsafe bool loadWithFabArtBez(string str0)
		{
			if ((str0 ?? "").Trim() == "")
				return Lade(null);
			return Lade(ArtikelTabellen.Erster("artikel", db => string.Equals(db.GetTrim("BEZEICH"), str0.Trim(), StringComparison.OrdinalIgnoreCase)));
		}
		/// <summary>
		/// The maker's article number (LIEF_NR, compared as FABTRIM does) of this supplier.
		/// </summary>
		public unsafe bool loadWithLieferantFabArtNr(string rfstrLieferant, string rfstrFabArtNr, bool bRefresh)
		{
			return Lade(ArtikelTabellen.Erster("artikel", db => GleicheArtNr(db.GetStr("LIEF_NR"), rfstrFabArtNr) && DBSatz.GleicheNr(db.GetStr("LIEFERANT"), rfstrLieferant)));
		}
		/// <summary>
		/// The article an EAN code belongs to.
		/// </summary>
		public unsafe bool loadWithEAN_Code(string strArtikelNr)
		{
			DBSatz ean = (strArtikelNr ?? "").Trim() == "" ? null : ArtikelTabellen.Erster("ean_code", db => db.GetTrim("CODE") == strArtikelNr.Trim());
			return ean != null ? loadWithIArtNr(ean.GetTrim("iartnr", false)) : Lade(null);
		}
		/// <summary>
		/// The internal number and size position ("00001203") of an EAN code; empty when the code
		/// is unknown.
		/// </summary>
		public unsafe static string PruefeBarcode(string strBarcode)
		{
			if ((strBarcode ?? "").Trim() == "")
				return "";
			DBSatz ean = ArtikelTabellen.Erster("ean_code", db => db.GetTrim("CODE") == strBarcode.Trim());
			return ean == null ? "" : ean.GetTrim("iartnr", false) + string.Format("{0:D02}", ean.GetInt("groesse", false));
		}
		public unsafe static string[] getArtikelMitFabArtNr(string strNr, bool bRefresh)
		{
			return ArtikelTabellen.Alle("artikel", db => GleicheArtNr(db.GetStr("LIEF_NR"), strNr)).ConvertAll(s => s.GetTrim("iartnr", false)).ToArray();
		}
		public unsafe static string[] getArtikelMitKatNr(string strKatNr, bool bRefresh)
		{
			return ArtikelTabellen.Alle("artikel", db => GleicheArtNr(db.GetStr("KAT_NR"), strKatNr)).ConvertAll(s => s.GetTrim("iartnr", false)).ToArray();
		}

		/// <summary>
		/// True when the article stands in ARTIKEL (bRefresh reads it again).
		/// </summary>
		public unsafe bool IstPersistent(bool bRefresh)
		{
			if (bRefresh)
				Satz.Aktualisiere();
			return Satz.IstGueltig && IArtNr != "";
		}

		/// <summary>
		/// Appends the article: a new internal number (the highest one plus 1) when none is set, the
		/// entry date, then the texts and codes set so far. 0 (DBCode.__r4success) when it was
		/// written, -1 when the article already stands in the table or could not be written.
		/// </summary>
		public unsafe int insert()
		{
			if (IstPersistent(false))
				return -1;
			DBSatz s = Satz;
			if (IArtNr == "")
				s.Set("iartnr", NaechsteIArtNr(), false);
			if (s.GetDatum("erf_datum", false) == DateTime.MinValue)
				s.Set("erf_datum", DateTime.Today, false);
			if (!s.Einfuegen())
				return -1;
			SchreibeTexte();
			SchreibeEANs();
			return DBCode.__r4success;
		}

		private static string NaechsteIArtNr()
		{
			long lMax = 0, l;
			using (DBDatei db = ArtikelTabellen.Oeffne("artikel"))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
					if (long.TryParse(db.GetTrim("IARTNR"), out l) && l > lMax)
						lMax = l;
			}
			return ArtikelTabellen.Nr("artikel", "iartnr", (lMax + 1).ToString());
		}

		/// <summary>
		/// Writes what was set without bWrite: the record of an article in the table, else the new
		/// article (insert).
		/// </summary>
		public unsafe void schreibeArtikel()
		{
			if (!IstPersistent(false))
			{
				insert();
				return;
			}
			Satz.Schreibe();
			SchreibeTexte();
			SchreibeEANs();
		}

		/// <summary>
		/// The next free article number (ARTIKNR.MEM: A_GESLEN digits, the first A_LEN1 of them
		/// the article's goods group, the rest counted up from the highest number of that group);
		/// false without a goods group or when the group's numbers are used up.
		/// </summary>
		public unsafe bool makeNextArtikelNr(out string strNummer)
		{
			strNummer = "";
			int iGes = DBMem.GetMemInt("ARTIKNR.MEM", "A_GESLEN");
			int iLen1 = DBMem.GetMemInt("ARTIKNR.MEM", "A_LEN1");
			if (iGes <= 0 || iGes == int.MaxValue)
				return false;
			if (iLen1 < 0 || iLen1 >= iGes)
				iLen1 = 0;
			string strWG = "";
			if (iLen1 > 0)
			{
				strWG = Satz.GetTrim("wargrp", false);
				if (strWG == "" || strWG.Length > iLen1)
					return false;
				strWG = strWG.PadLeft(iLen1, '0');
			}
			long lMax = 0, l;
			using (DBDatei db = ArtikelTabellen.Oeffne("artikel"))
			{
				db.select();
				for (int rc = db.HISTop(); rc == DBCode.__r4success && !db.eof(); rc = db.HISSkip(1, true))
				{
					string strNr = db.GetTrim("ARTIKEL_NR");
					if (strNr.Length == iGes && strNr.StartsWith(strWG, StringComparison.Ordinal) && long.TryParse(strNr.Substring(iLen1), out l) && l > lMax)
						lMax = l;
				}
			}
			string strLfd = (lMax + 1).ToString().PadLeft(iGes - iLen1, '0');
			if (strLfd.Length > iGes - iLen1)
				return false;
			strNummer = strWG + strLfd;
			return true;
		}

		/// <summary>
		/// Sets a field; with bWrite an article of the table is written at once, with the texts
		/// waiting.
		/// </summary>
		private unsafe bool Setze(string strFeld, object wert, bool bWrite)
		{
			bool b = Satz.Set(strFeld, wert, bWrite);
			if (bWrite && IstPersistent(false))
				SchreibeTexte();
			return b;
		}

		// Texts (ART_TXT2).
		private List<DBSatz> TextSaetze(int iArt)
		{
			string strIArtNr = IArtNr;
			List<DBSatz> l = ArtikelTabellen.Alle("art_txt2", db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr) && db.GetInt("ART") == iArt);
			l.Sort((x, y) => x.GetInt("pos", false).CompareTo(y.GetInt("pos", false)));
			return l;
		}
		private unsafe string Text(int iArt, bool bRefresh)
		{
			string s;
			if (m_TexteOffen.TryGetValue(iArt, out s))
				return s.Trim();
			if (!IstPersistent(false))
				return "";
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			foreach (DBSatz t in TextSaetze(iArt))
				sb.Append(t.GetStr("text", false));
			return sb.ToString().Trim();
		}
		private unsafe bool SetzeText(int iArt, string strText, bool bWrite)
		{
			m_TexteOffen[iArt] = strText ?? "";
			return !bWrite || !IstPersistent(false) || SchreibeTexte();
		}
		/// <summary>
		/// Replaces the stored texts of each kind set so far by the new text, cut into lines of
		/// the width of TEXT.
		/// </summary>
		private unsafe bool SchreibeTexte()
		{
			if (m_TexteOffen.Count == 0)
				return true;
			int iLen = Math.Max(1, DBCode.DBGetFeldLen("art_txt2", "text"));
			string strIArtNr = IArtNr;
			bool bOK = true;
			foreach (KeyValuePair<int, string> kv in m_TexteOffen)
			{
				foreach (DBSatz alt in TextSaetze(kv.Key))
					bOK &= alt.Loesche();
				string strText = kv.Value.TrimEnd();
				for (int i = 0, iPos = 1; i < strText.Length; i += iLen, iPos++)
				{
					DBSatz t = new DBSatz("art_txt2");
					t.Set("iartnr", strIArtNr, false);
					t.Set("art", kv.Key, false);
					t.Set("pos", iPos, false);
					t.Set("text", strText.Substring(i, Math.Min(iLen, strText.Length - i)), false);
					bOK &= t.Einfuegen();
				}
			}
			m_TexteOffen.Clear();
			return bOK;
		}
		/// <summary>
		/// The internal, declaration and catalogue texts (ART_TXT2 kinds 20-22).
		/// </summary>
		public unsafe bool setArtikelText(string strIntern, string strDeklaration, string strKatalog, bool bWrite)
		{
			m_TexteOffen[TextIntern] = strIntern ?? "";
			m_TexteOffen[TextDeklaration] = strDeklaration ?? "";
			m_TexteOffen[TextKatalog] = strKatalog ?? "";
			return !bWrite || !IstPersistent(false) || SchreibeTexte();
		}

		// Numbers kept at the width of their field.
		public unsafe bool setLieferant(uint lLief, bool bWrite) => setLieferant(lLief.ToString(), bWrite);
		public unsafe bool setLieferant(string rfLief, bool bWrite) => Setze("lieferant", ArtikelTabellen.Nr("artikel", "lieferant", rfLief), bWrite);
		public unsafe bool setWarGrp(string rfWarGrp, bool bWrite) => Setze("wargrp", ArtikelTabellen.Nr("artikel", "wargrp", rfWarGrp), bWrite);
		public unsafe bool setBezugNr(string rfBezugNr, bool bWrite)
		{
			int i;
			return int.TryParse((rfBezugNr ?? "").Trim(), out i) ? Setze("bezugnr", i, bWrite) : false;
		}
		/// <summary>
		/// Signals 1 to 3; other numbers set nothing.
		/// </summary>
		public unsafe bool setSignal(int signalNummer, string signalText, bool bWrite)
		{
			switch (signalNummer)
			{
				case 1: return setSignal1(signalText, bWrite);
				case 2: return setSignal2(signalText, bWrite);
				case 3: return setSignal3(signalText, bWrite);
				default: return false;
			}
		}

		// FEDAS: category and experience area in FED_KAT/FED_ERLEB; main and sub assortment are the
		// first two characters and the third of WARGRP (012's CTaldeVik_Artikel).
		private string WarGrpTeil(int iAb, int iLen)
		{
			string s = Satz.GetStr("wargrp", false);
			return s.Length >= iAb + iLen ? s.Substring(iAb, iLen).Trim() : "";
		}
		public unsafe string getFedHaupt(bool bRefresh) { if (bRefresh) Satz.Aktualisiere(); return WarGrpTeil(0, 2); }
		public unsafe string getFedUnter(bool bRefresh) { if (bRefresh) Satz.Aktualisiere(); return WarGrpTeil(2, 1); }
		public unsafe string getFedasWarGrp(bool bRefresh) { if (bRefresh) Satz.Aktualisiere(); return WarGrpTeil(0, 3); }
		public unsafe bool setFedasWargrp(string rfEASFedKat, string rfEASErleb, string rfEASHaupt, string rfEASUnter, bool bWrite)
		{
			Satz.Set("fed_kat", rfEASFedKat ?? "", false);
			Satz.Set("fed_erleb", rfEASErleb ?? "", false);
			return Setze("wargrp", (rfEASHaupt ?? "").Trim() + (rfEASUnter ?? "").Trim(), bWrite);
		}
		private static string FedasText(string strFeld, string strWert, string strTextFeld)
		{
			if ((strWert ?? "").Trim() == "")
				return "";
			DBSatz f = ArtikelTabellen.Erster("fedas", db => db.GetTrim(strFeld) == strWert.Trim());
			return f == null ? "" : f.GetTrim(strTextFeld, false);
		}
		public unsafe string getFedKatBez(bool bRefresh) => FedasText("KAT", getFedKat(bRefresh), "KATTEXT");
		public unsafe string getFedErlebBez(bool bRefresh) => FedasText("ERLEB", getFedErleb(bRefresh), "ERLEBTEXT");
		public unsafe string getFedHauptBez(bool bRefresh) => FedasText("WHG", getFedHaupt(bRefresh), "WHGTEXT");
		public unsafe string getFedUnterBez(bool bRefresh) => FedasText("WARGRP", getFedasWarGrp(bRefresh), "WARGRPTEXT");

		// The labels of the attributes, from their catalogues.
		private string LieferantName(bool bRefresh)
		{
			using (AI_Lieferant l = AI_Lieferant.getObject(getLieferant(bRefresh)))
				return l.istGueltig() ? l.getName1().Trim() : "";
		}
		public unsafe string getLieferantBez(bool bRefresh) => LieferantName(bRefresh);
		/// <summary>
		/// The supplier's name at the 14 characters of the old field.
		/// </summary>
		public unsafe string getLiefBez(bool bRefresh)
		{
			string s = LieferantName(bRefresh);
			return s.Length > 14 ? s.Substring(0, 14) : s;
		}
		public unsafe string getWarGrpBez(bool bRefresh) => AI_Warengruppe.getText(getWarGrp(bRefresh));
		public unsafe string getArtBez(bool bRefresh) => AI_ArtikelArt.getText(getArt(bRefresh));
		public unsafe string getFarbeBez(bool bRefresh) => AI_Farbe.getText(getFarbe(bRefresh));
		public unsafe string getSaisonBez(bool bRefresh) => AI_Saison.getText(getSaison(bRefresh));
		public unsafe string getFormBez(bool bRefresh) => AI_Form.getText(getForm(bRefresh));
		public unsafe string getWeiteBez(bool bRefresh) => AI_Weite.getText(getWeite(bRefresh));
		public unsafe string getMaterialBez(bool bRefresh) => AI_Material.getText(getMaterial(bRefresh));
		public unsafe string getPreisKlassBez(bool bRefresh) => AI_Preisklasse.getText(getPreisKlass(bRefresh));
		public unsafe string getAbwEtiBez(bool bRefresh) => AI_EtikettArt.getText(getAbwEti(bRefresh));
		public unsafe string getZielGrpBez(bool bRefresh)
		{
			using (AI_Zielgrp z = AI_Zielgrp.getObject(getZielGrp(bRefresh)))
				return z.getText();
		}
		public unsafe string getKennNrBez(bool bRefresh) => AI_Signal.getText(getKennNr(bRefresh));
		public unsafe string getSignal1Bez(bool bRefresh) => AI_Signal.getText(getSignal1(bRefresh));
		public unsafe string getSignal2Bez(bool bRefresh) => AI_Signal.getText(getSignal2(bRefresh));
		public unsafe string getSignal3Bez(bool bRefresh) => AI_Signal.getText(getSignal3(bRefresh));
		public unsafe bool getLiefertSPoCCLagerMengen(bool bRefresh)
		{
			using (AI_Lieferant l = AI_Lieferant.getObject(getLieferant(bRefresh)))
				return l.istGueltig() && l.getLiefertSPoCCLagerMengen();
		}

		/// <summary>
		/// The value of the article-kind field (getArtikTyp) that marks a collective article: the
		/// code shows kinds 1 to 3 only, so it is the next number.
		/// </summary>
		public unsafe static string TypSammelartikel => "4";
		public unsafe bool istJetztSammelArtikel(bool bRefresh) => getArtikTyp(bRefresh) == TypSammelartikel;

		/// <summary>
		/// The weight (GEWICHT): one per article, the size position selects nothing (no store per
		/// size is named).
		/// </summary>
		public unsafe double getArtikelgewicht(int iGrPos, bool bRefresh) => getGewicht(bRefresh);
		public unsafe double getArtikelgewicht(bool bRefresh) => getGewicht(bRefresh);

		/// <summary>
		/// Active in the shop's article list ISHOPART (shop 0: in any shop).
		/// </summary>
		public unsafe bool getIShopAktiv(int i0)
		{
			string strIArtNr = IArtNr;
			return ArtikelTabellen.Erster("ishopart", db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr) && (i0 == 0 || DBSatz.GleicheNr(db.GetStr("ISHOPNR"), i0.ToString())) && db.GetBool("AKTIV")) != null;
		}
		/// <summary>
		/// The stock branches of the article for a shop (ISHOPFIL.BESTANDFIL).
		/// </summary>
		public unsafe string[] getIShopBestFil(int lShop, bool bRefresh)
		{
			string strIArtNr = IArtNr;
			List<string> l = new List<string>();
			foreach (DBSatz s in ArtikelTabellen.Alle("ishopfil", db => DBSatz.GleicheNr(db.GetStr("IARTNR"), strIArtNr) && DBSatz.GleicheNr(db.GetStr("ISHOPNR"), lShop.ToString())))
				if (s.GetTrim("bestandfil", false) != "" && !l.Contains(s.GetTrim("bestandfil", false)))
					l.Add(s.GetTrim("bestandfil", false));
			return l.ToArray();
		}

		public unsafe string getIArtNr(bool bRefresh) => Satz.GetTrim("iartnr", bRefresh);
		public unsafe string getArtikel_Nr(bool bRefresh) => Satz.GetTrim("artikel_nr", bRefresh);
		public unsafe string getErsatzArt(bool bRefresh) => Satz.GetTrim("ersatz_art", bRefresh);
		public unsafe string getLieferant(bool bRefresh) => Satz.GetTrim("lieferant", bRefresh);
		public unsafe string getBezugNr(bool bRefresh) => Satz.GetTrim("bezugnr", bRefresh);
		public unsafe string getMarke(bool bRefresh) => Satz.GetTrim("marke", bRefresh);
		public unsafe string getWarGrp(bool bRefresh) => Satz.GetTrim("wargrp", bRefresh);
		public unsafe string getFedKat(bool bRefresh) => Satz.GetTrim("fed_kat", bRefresh);
		public unsafe string getFedErleb(bool bRefresh) => Satz.GetTrim("fed_erleb", bRefresh);
		public unsafe string getZielGrp(bool bRefresh) => Satz.GetTrim("zielgrp", bRefresh);
		public unsafe string getArtikTyp(bool bRefresh) => Satz.GetTrim("artik_typ", bRefresh);
		public unsafe string getKennNr(bool bRefresh) => Satz.GetTrim("kennnr", bRefresh);
		public unsafe string getSignal1(bool bRefresh) => Satz.GetTrim("signal1", bRefresh);
		public unsafe string getSignal2(bool bRefresh) => Satz.GetTrim("signal2", bRefresh);
		public unsafe string getSignal3(bool bRefresh) => Satz.GetTrim("signal3", bRefresh);
		public unsafe string getLiefNr(bool bRefresh) => Satz.GetTrim("lief_nr", bRefresh);
		public unsafe string getBezeich(bool bRefresh) => Satz.GetTrim("bezeich", bRefresh);
		public unsafe string getZusText(bool bRefresh) => Satz.GetTrim("zus_text", bRefresh);
		public unsafe string getLagerort(bool bRefresh) => Satz.GetTrim("lagerort", bRefresh);
		public unsafe string getECC_ID(bool bRefresh) => Satz.GetTrim("ecc_id", bRefresh);
		public unsafe string getECC_ArtNr(bool bRefresh) => Satz.GetTrim("ecc_artnr", bRefresh);
		public unsafe string getHerkunftlandISO(bool bRefresh) => Satz.GetTrim("herkunft", bRefresh);
		public unsafe string getZollTarif(bool bRefresh) => Satz.GetTrim("zolltarif", bRefresh);
		public unsafe string getWarentarifNr(bool bRefresh) => Satz.GetTrim("zolltarif", bRefresh);
		public unsafe string getEASWarGrp(bool bRefresh) => Satz.GetTrim("eas_wargrp", bRefresh);
		public unsafe string getKatNr(bool bRefresh) => Satz.GetTrim("kat_nr", bRefresh);
		public unsafe string getDekade(bool bRefresh) => Satz.GetTrim("dekade", bRefresh);
		public unsafe string getMonat(bool bRefresh) => Satz.GetTrim("monat", bRefresh);
		public unsafe string getJahr(bool bRefresh) => Satz.GetTrim("jahr", bRefresh);
		public unsafe string getGrundArt(bool bRefresh) => Satz.GetTrim("grundart", bRefresh);
		public unsafe int getArt(bool bRefresh) => Satz.GetInt("art", bRefresh);
		public unsafe int getFarbe(bool bRefresh) => Satz.GetInt("farbe", bRefresh);
		public unsafe int getSaison(bool bRefresh) => Satz.GetInt("saison", bRefresh);
		public unsafe int getForm(bool bRefresh) => Satz.GetInt("form", bRefresh);
		public unsafe int getWeite(bool bRefresh) => Satz.GetInt("weite", bRefresh);
		public unsafe int getMaterial(bool bRefresh) => Satz.GetInt("material", bRefresh);
		public unsafe int getGroess(bool bRefresh) => Satz.GetInt("groess", bRefresh);
		public unsafe int getPreisKlass(bool bRefresh) => Satz.GetInt("preisklass", bRefresh);
		public unsafe int getAnzBest(bool bRefresh) => Satz.GetInt("anz_best", bRefresh);
		public unsafe int getEinheit(bool bRefresh) => Satz.GetInt("einheit", bRefresh);
		public unsafe int getAbwEti(bool bRefresh) => Satz.GetInt("abw_eti", bRefresh);
		public unsafe System.DateTime getErfDatum(bool bRefresh) => Satz.GetDatum("erf_datum", bRefresh);
		public unsafe System.DateTime getErstEinsatzDatum(bool bRefresh) => Satz.GetDatum("edatum1", bRefresh);
		public unsafe System.DateTime getEinsatzDatum(bool bRefresh) => Satz.GetDatum("edatum", bRefresh);
		public unsafe System.DateTime getLieferbarAbDatum(bool bRefresh) => ArtikelTabellen.TextDatum(Satz.GetStr("liefbarab", bRefresh));
		public unsafe System.DateTime getLieferbarBisDatum(bool bRefresh) => ArtikelTabellen.TextDatum(Satz.GetStr("liefbarbis", bRefresh));
		public unsafe System.DateTime getBestellbarAbDatum(bool bRefresh) => ArtikelTabellen.TextDatum(Satz.GetStr("bestbarab", bRefresh));
		public unsafe System.DateTime getBestellbarBisDatum(bool bRefresh) => ArtikelTabellen.TextDatum(Satz.GetStr("bestbarbis", bRefresh));
		public unsafe double getGewicht(bool bRefresh) => Satz.GetDouble("gewicht", bRefresh);
		public unsafe bool getBild(bool bRefresh) => Satz.GetBool("bild", bRefresh);
		public unsafe bool getNOS_Artikel(bool bRefresh) => Satz.GetTrim("nosartikel", bRefresh) == "1";
		public unsafe string getBenutzer1(bool bRefresh) => Text(1, bRefresh);
		public unsafe string getBenutzer2(bool bRefresh) => Text(2, bRefresh);
		public unsafe string getBenutzer3(bool bRefresh) => Text(3, bRefresh);
		public unsafe string getBenutzer4(bool bRefresh) => Text(4, bRefresh);
		public unsafe string getBenutzer5(bool bRefresh) => Text(5, bRefresh);
		public unsafe string getBenutzer6(bool bRefresh) => Text(6, bRefresh);
		public unsafe string getBenutzer7(bool bRefresh) => Text(7, bRefresh);
		public unsafe string getBenutzer8(bool bRefresh) => Text(8, bRefresh);
		public unsafe string getBenutzer9(bool bRefresh) => Text(9, bRefresh);
		public unsafe string getBenutzer10(bool bRefresh) => Text(10, bRefresh);
		public unsafe string getBenutzer11(bool bRefresh) => Text(11, bRefresh);
		public unsafe string getBenutzer12(bool bRefresh) => Text(12, bRefresh);
		public unsafe string getBenutzer13(bool bRefresh) => Text(13, bRefresh);
		public unsafe string getBenutzer14(bool bRefresh) => Text(14, bRefresh);
		public unsafe string getBenutzer15(bool bRefresh) => Text(15, bRefresh);
		public unsafe string getFarbTxt(bool bRefresh) => Text(TextFarbe, bRefresh);
		public unsafe string getMaterialTxt(bool bRefresh) => Text(TextMaterial, bRefresh);
		public unsafe string getFormTxt(bool bRefresh) => Text(TextForm, bRefresh);
		public unsafe string getWeiteTxt(bool bRefresh) => Text(TextWeite, bRefresh);
		public unsafe bool setECC_ID(string rfECC_ID, bool bWrite) => Setze("ecc_id", rfECC_ID ?? "", bWrite);
		public unsafe bool setECC_ArtNr(string rfECC_ArtNr, bool bWrite) => Setze("ecc_artnr", rfECC_ArtNr ?? "", bWrite);
		public unsafe bool setZollTarif(string rfZollTarif, bool bWrite) => Setze("zolltarif", rfZollTarif ?? "", bWrite);
		public unsafe bool setHerkunftlandISO(string rfHerkunftlandISO, bool bWrite) => Setze("herkunft", rfHerkunftlandISO ?? "", bWrite);
		public unsafe bool setDekade(string strDekade, bool bWrite) => Setze("dekade", strDekade ?? "", bWrite);
		public unsafe bool setMonat(string strMonat, bool bWrite) => Setze("monat", strMonat ?? "", bWrite);
		public unsafe bool setJahr(string strJahr, bool bWrite) => Setze("jahr", strJahr ?? "", bWrite);
		public unsafe bool setArtikTyp(string strArtik_Typ, bool bWrite) => Setze("artik_typ", strArtik_Typ ?? "", bWrite);
		public unsafe bool setLiefFil(string strLiefFil, bool bWrite) => Setze("lieffil", strLiefFil ?? "", bWrite);
		public unsafe bool setBezeich(string rfBezeich, bool bWrite) => Setze("bezeich", rfBezeich ?? "", bWrite);
		public unsafe bool setZus_Text(string rfZus_Tex, bool bWrite) => Setze("zus_text", rfZus_Tex ?? "", bWrite);
		public unsafe bool setKennNr(string rfKennNr, bool bWrite) => Setze("kennnr", rfKennNr ?? "", bWrite);
		public unsafe bool setSignal1(string rfSignal, bool bWrite) => Setze("signal1", rfSignal ?? "", bWrite);
		public unsafe bool setSignal2(string rfSignal, bool bWrite) => Setze("signal2", rfSignal ?? "", bWrite);
		public unsafe bool setSignal3(string rfSignal, bool bWrite) => Setze("signal3", rfSignal ?? "", bWrite);
		public unsafe bool setMarke(string rfMarke, bool bWrite) => Setze("marke", rfMarke ?? "", bWrite);
		public unsafe bool setLiefNr(string rfLiefNr, bool bWrite) => Setze("lief_nr", rfLiefNr ?? "", bWrite);
		public unsafe bool setKat_Nr(string rfKat_Nr, bool bWrite) => Setze("kat_nr", rfKat_Nr ?? "", bWrite);
		public unsafe bool setGrundArt(string rfGrundArt, bool bWrite) => Setze("grundart", rfGrundArt ?? "", bWrite);
		public unsafe bool setEASWarGrp(string rfEASWarGrp, bool bWrite) => Setze("eas_wargrp", rfEASWarGrp ?? "", bWrite);
		public unsafe bool setErsatzArt(string eArt, bool bWrite) => Setze("ersatz_art", eArt ?? "", bWrite);
		public unsafe bool setZielGrp(string rfZielGrp, bool bWrite) => Setze("zielgrp", rfZielGrp ?? "", bWrite);
		public unsafe bool setIArtNr(string rfIArtNr, bool bWrite) => Setze("iartnr", rfIArtNr ?? "", bWrite);
		public unsafe bool setArtikel_Nr(string rfArtikelNr, bool bWrite) => Setze("artikel_nr", rfArtikelNr ?? "", bWrite);
		public unsafe bool setFuerFil(string strFuer_Fil, bool bWrite) => Setze("fuer_fil", strFuer_Fil ?? "", bWrite);
		public unsafe bool setLagerort(string strLagerort, bool bWrite) => Setze("lagerort", strLagerort ?? "", bWrite);
		public unsafe bool setAbsortAnz(uint lAbsortAnz, bool bWrite) => Setze("absort_anz", (int)lAbsortAnz, bWrite);
		public unsafe bool setAnzBest(int lAnzBest, bool bWrite) => Setze("anz_best", (int)lAnzBest, bWrite);
		public unsafe bool setAutoDispo(int enAutoDispo, bool bWrite) => Setze("autodispo", (int)enAutoDispo, bWrite);
		public unsafe bool setLiefzeit(int lLiefzeit, bool bWrite) => Setze("liefzeit", (int)lLiefzeit, bWrite);
		public unsafe bool setVerCode(uint lVerCode, bool bWrite) => Setze("ver_code", (int)lVerCode, bWrite);
		public unsafe bool setBezugNr(uint lLief, bool bWrite) => Setze("bezugnr", (int)lLief, bWrite);
		public unsafe bool setFarbe(uint lFarbe, bool bWrite) => Setze("farbe", (int)lFarbe, bWrite);
		public unsafe bool setSaison(int lSaison, bool bWrite) => Setze("saison", (int)lSaison, bWrite);
		public unsafe bool setGroess(int lGroess, bool bWrite) => Setze("groess", (int)lGroess, bWrite);
		public unsafe bool setForm(uint lForm, bool bWrite) => Setze("form", (int)lForm, bWrite);
		public unsafe bool setWeite(uint lWeite, bool bWrite) => Setze("weite", (int)lWeite, bWrite);
		public unsafe bool setMaterial(uint lMaterial, bool bWrite) => Setze("material", (int)lMaterial, bWrite);
		public unsafe bool setAbwEti(uint lAbwEti, bool bWrite) => Setze("abw_eti", (int)lAbwEti, bWrite);
		public unsafe bool setPreisKlass(uint lPreisKlass, bool bWrite) => Setze("preisklass", (int)lPreisKlass, bWrite);
		public unsafe bool setArt(uint lArt, bool bWrite) => Setze("art", (int)lArt, bWrite);
		public unsafe bool setEinheit(uint lEinheit, bool bWrite) => Setze("einheit", (int)lEinheit, bWrite);
		public unsafe bool setDispo_Von1(System.DateTime dt, bool bWrite) => Setze("dispo_von1", dt, bWrite);
		public unsafe bool setDispo_Von2(System.DateTime dt, bool bWrite) => Setze("dispo_von2", dt, bWrite);
		public unsafe bool setDispo_Bis1(System.DateTime dt, bool bWrite) => Setze("dispo_bis1", dt, bWrite);
		public unsafe bool setDispo_Bis2(System.DateTime dt, bool bWrite) => Setze("dispo_bis2", dt, bWrite);
		public unsafe bool setBezRek(sbyte cBezRek, bool bWrite) => Setze("bezrek", cBezRek == 0 ? "" : ((char)cBezRek).ToString(), bWrite);
		public unsafe bool setEtiDruck(sbyte cEtiDruck, bool bWrite) => Setze("etidruck", cEtiDruck == 0 ? "" : ((char)cEtiDruck).ToString(), bWrite);
		public unsafe bool setNOS_Artikel(bool bNOS, bool bWrite) => Setze("nosartikel", bNOS ? "1" : "0", bWrite);
		public unsafe bool setBild(bool bWert, bool bWrite) => Setze("bild", bWert, bWrite);
		public unsafe bool setBenutzer1(string strTxt, bool bWrite) => SetzeText(1, strTxt, bWrite);
		public unsafe bool setBenutzer2(string strTxt, bool bWrite) => SetzeText(2, strTxt, bWrite);
		public unsafe bool setBenutzer3(string strTxt, bool bWrite) => SetzeText(3, strTxt, bWrite);
		public unsafe bool setBenutzer4(string strTxt, bool bWrite) => SetzeText(4, strTxt, bWrite);
		public unsafe bool setBenutzer5(string strTxt, bool bWrite) => SetzeText(5, strTxt, bWrite);
		public unsafe bool setBenutzer6(string strTxt, bool bWrite) => SetzeText(6, strTxt, bWrite);
		public unsafe bool setBenutzer7(string strTxt, bool bWrite) => SetzeText(7, strTxt, bWrite);
		public unsafe bool setBenutzer8(string strTxt, bool bWrite) => SetzeText(8, strTxt, bWrite);
		public unsafe bool setBenutzer9(string strTxt, bool bWrite) => SetzeText(9, strTxt, bWrite);
		public unsafe bool setBenutzer10(string strTxt, bool bWrite) => SetzeText(10, strTxt, bWrite);
		public unsafe bool setBenutzer11(string strTxt, bool bWrite) => SetzeText(11, strTxt, bWrite);
		public unsafe bool setBenutzer12(string strTxt, bool bWrite) => SetzeText(12, strTxt, bWrite);
		public unsafe bool setBenutzer13(string strTxt, bool bWrite) => SetzeText(13, strTxt, bWrite);
		public unsafe bool setBenutzer14(string strTxt, bool bWrite) => SetzeText(14, strTxt, bWrite);
		public unsafe bool setBenutzer15(string strTxt, bool bWrite) => SetzeText(15, strTxt, bWrite);
		public unsafe bool setFarbTxt(string rfFarbTxt, bool bWrite) => SetzeText(TextFarbe, rfFarbTxt, bWrite);
		public unsafe bool setMaterialTxt(string rfMaterialTxt, bool bWrite) => SetzeText(TextMaterial, rfMaterialTxt, bWrite);
		public unsafe bool setFormTxt(string rfFormTxt, bool bWrite) => SetzeText(TextForm, rfFormTxt, bWrite);
		public unsafe bool setWeiteTxt(string rfWeiteTxt, bool bWrite) => SetzeText(TextWeite, rfWeiteTxt, bWrite);


		// What nothing shows.
		/// <summary>
		/// The season of the article as of a date: which season numbering (AI_Saison's current,
		/// last and before-last season) it answers in is not shown.
		/// </summary>
		/// <summary>
		/// The article's season as seen on the day: AKTSAISON for the season whose VON-BIS span
		/// holds the day, VORSAISON and VORVORSAISON for the two that start before it (seasons in
		/// order of VON), else the article's own season number.
		/// </summary>
		public unsafe int getSaison(System.DateTime dtStichTag)
		{
			int iSaison = getSaison(false);
			List<AI_Saison> l = new List<AI_Saison>(AI_Saison.getObjList());
			l.RemoveAll(s => s.getVonDatum() == DateTime.MinValue);
			l.Sort((x, y) => x.getVonDatum().CompareTo(y.getVonDatum()));
			int iAkt = l.FindIndex(s => s.getNr() == AI_Saison.getSaison(dtStichTag));
			int[] vRelativ = { AI_Saison.AKTSAISON, AI_Saison.VORSAISON, AI_Saison.VORVORSAISON };
			for (int i = 0; iAkt >= 0 && i < vRelativ.Length && iAkt - i >= 0; i++)
				if (l[iAkt - i].getNr() == iSaison)
					return vRelativ[i];
			return iSaison;
		}
		/// <summary>
		/// The price validities (AI_PreisGueltigkeit) of a client: no list of them and no table is
		/// named.
		/// </summary>
		public unsafe int getPreisGueltigkeiten(string strIArtNr, out ArrayList alPreisgueltigkeiten, bool bNichtAbgelaufen) => throw new NotImplementedException("AI_Artikel.getPreisGueltigkeiten");
		/// <summary>
		/// The mixed purchase prices (MISCHEKB ...): how they are averaged is not shown.
		/// </summary>
		public unsafe void BerechMischEK() => throw new NotImplementedException("AI_Artikel.BerechMischEK");
		/// <summary>
		/// A side article: internal number 000000 without an ARTIKEL record, a sale without a
		/// stock article whose size position is its article kind (ARTI_ART), as the tills and the
		/// sales report book it.
		/// </summary>
		public unsafe bool IstNebenArtikel() => !IstPersistent(false) && IstNebenArtikelNr(Satz.GetTrim("iartnr", false));
		private static bool IstNebenArtikelNr(string strIArtNr) => strIArtNr != "" && strIArtNr.Trim('0') == "";
	}
}
