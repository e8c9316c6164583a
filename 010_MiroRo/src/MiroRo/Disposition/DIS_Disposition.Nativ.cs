using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace MiroRo.Disposition
{
	/// <summary>
	/// The dispositions (purchase orders) of one article: the records of ARTBEST (IARTNR, FILIALE,
	/// JAHR, MONAT, DEKADE "1"-"3" or a day as a letter, "A" = 1st; the ordered quantity of size n
	/// in BEGRn). The native object is the article's internal number.
	/// </summary>
	partial class DIS_Disposition
	{
		private unsafe string IArtNr => Nativ.Objekt<string>(this.m_pDispo) ?? "";

		public unsafe void ReleaseDispo()
		{
			Nativ.Freigeben(this.m_pDispo);
			this.m_pDispo = null;
		}

		public unsafe DIS_Disposition(MiroRo.Artikel.AI_Artikel Artikel)
		{
			this.m_pDispo = Nativ.Zeiger<CDIS_Disposition>(Artikel.getIArtNr());
		}

		public DIS_Disposition()
		{
		}

		public unsafe bool istGueltig() => this.m_pDispo != null && IArtNr != "";

		/// <summary>
		/// The stored period: "1" to "3" as they are, a day (letter) as its number with two digits.
		/// </summary>
		private static string Dekade(string strDekade)
		{
			strDekade = strDekade.Trim();
			if (strDekade.Length == 1 && char.IsLetter(strDekade[0]))
				return (char.ToUpperInvariant(strDekade[0]) - 64).ToString("D2", CultureInfo.InvariantCulture);
			return strDekade;
		}

		/// <summary>
		/// The period as the table keeps it: "1" to "3" as they are, a day 1-31 as its letter.
		/// </summary>
		private static string DekadeFeld(string strDekade)
		{
			int iTag;
			strDekade = (strDekade ?? "").Trim();
			if (strDekade != "1" && strDekade != "2" && strDekade != "3" && int.TryParse(strDekade, out iTag) && iTag >= 1 && iTag <= 31)
				return ((char)(64 + iTag)).ToString();
			return strDekade;
		}

		/// <summary>
		/// The last day of the period: the 10th, the 20th, the month's last day, or the day itself.
		/// </summary>
		internal static DateTime TerminEnde(DBSatz s)
		{
			DateTime dt = Termin(s);
			if (dt == DateTime.MinValue)
				return dt;
			string strDekade = s.GetTrim("dekade", false);
			return strDekade == "1" ? dt.AddDays(9) : strDekade == "2" ? dt.AddDays(9) : strDekade == "3" ? dt.AddDays(DateTime.DaysInMonth(dt.Year, dt.Month) - 21) : dt;
		}

		/// <summary>
		/// The first day of the period, for ordering the dispositions.
		/// </summary>
		internal static DateTime Termin(DBSatz s)
		{
			int iJahr = s.GetInt("jahr", false), iMonat = s.GetInt("monat", false);
			if (iJahr < 1 || iMonat < 1 || iMonat > 12)
				return DateTime.MinValue;
			string strDekade = s.GetTrim("dekade", false);
			int iTag = strDekade == "2" ? 11 : strDekade == "3" ? 21 : strDekade == "1" ? 1 : Math.Max(1, int.Parse(Dekade(strDekade == "" ? "A" : strDekade), CultureInfo.InvariantCulture));
			return new DateTime(iJahr, iMonat, Math.Min(iTag, DateTime.DaysInMonth(iJahr, iMonat)));
		}

		/// <summary>
		/// The quantities BEGR1 ... BEGRn of a disposition (index 0 is size 1).
		/// </summary>
		internal static int[] Mengen(DBSatz s)
		{
			List<int> l = new List<int>();
			for (int i = 1; s.GetStr("begr" + i, false) != ""; i++)
				l.Add(s.GetInt("begr" + i, false));
			return l.ToArray();
		}

		private static bool ZumMandanten(DBSatz s, string strMandant)
		{
			if (string.IsNullOrEmpty(strMandant))
				return true;
			using (MiroRo.Basisdaten.AI_Filiale fil = MiroRo.Basisdaten.AI_Filiale.getObject(s.GetTrim("filiale", false)))
				return fil.istGueltig() && DBSatz.GleicheNr(fil.getMandant(), strMandant);
		}

		/// <summary>
		/// The article's dispositions with an open quantity, oldest period first.
		/// </summary>
		private List<DBSatz> Dispos(string strMandant)
		{
			string strIArtNr = IArtNr;
			List<DBSatz> l = Saetze.Alle("artbest", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr) && ZumMandanten(s, strMandant));
			l.Sort((x, y) => Termin(x).CompareTo(Termin(y)));
			return l;
		}

		public unsafe bool getFirstLastDispoTermin(out string strFil, out string strDekade, out string strMonat, out string strJahr4, bool bFirst, string strMandant)
		{
			strFil = strDekade = strMonat = strJahr4 = "";
			if (!istGueltig())
				return false;
			List<DBSatz> l = Dispos(strMandant).FindAll(s => Saetze.Summe(Mengen(s)) > 0);
			if (l.Count == 0)
				return false;
			DBSatz satz = bFirst ? l[0] : l[l.Count - 1];
			strFil = satz.GetTrim("filiale", false);
			strDekade = Dekade(satz.GetTrim("dekade", false));
			strMonat = satz.GetTrim("monat", false);
			strJahr4 = satz.GetTrim("jahr", false);
			return true;
		}

		/// <summary>
		/// Takes the quantities off the disposition with the internal order number (and branch)
		/// or, without a number, off the one of the branch and period; with no quantities the
		/// whole disposition goes. A disposition left empty is deleted. Returns the number of
		/// pieces taken off, -1 when there is no such disposition. bNeu and iProtTyp name the
		/// disposition protocol (ProtTyp), which no table here holds.
		/// </summary>
		public unsafe int DispoLoeschen(string strAufNrIntern, string strFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, bool bNeu, int iProtTyp)
		{
			if (!istGueltig())
				return -1;
			string strDek = DekadeFeld(strDekade);
			DBSatz satz = Dispos("").Find(s => (string.IsNullOrEmpty(strAufNrIntern) || DBSatz.GleicheNr(s.GetTrim("auf_nrint", false), strAufNrIntern))
				&& (string.IsNullOrEmpty(strFil) || DBSatz.GleicheNr(s.GetTrim("filiale", false), strFil))
				&& (!string.IsNullOrEmpty(strAufNrIntern) || (s.GetTrim("dekade", false) == strDek && DBSatz.GleicheNr(s.GetTrim("monat", false), strMonat) && DBSatz.GleicheNr(s.GetTrim("jahr", false), strJahr4))));
			if (satz == null)
				return -1;
			int[] vAlt = Mengen(satz);
			int iWeg = 0, iRest = 0;
			for (int i = 0; i < vAlt.Length; i++)
			{
				int iMinus = vSorti == null || vSorti.Length == 0 ? vAlt[i] : Math.Min(vAlt[i], i < vSorti.Length ? vSorti[i] : 0);
				iWeg += iMinus;
				iRest += vAlt[i] - iMinus;
				if (iMinus != 0)
					satz.Set("begr" + (i + 1), vAlt[i] - iMinus, false);
			}
			if (iRest == 0)
				satz.Loesche();
			else
				satz.Schreibe();
			return iWeg;
		}

		/// <summary>
		/// Orders the quantities for the branch and period: a disposition of the same period
		/// (not yet printed, unless bIgnoreDruckdat) takes them, added with bDispoErweitern and
		/// replaced otherwise; else a new one with the next internal order number. Returns the
		/// number of pieces ordered, -1 when the object has no article, -2 for an unknown branch
		/// or period, -3 when the table could not be written.
		/// </summary>
		public unsafe int erzeugeDispo(string strBestFil, string strVormFil, string strDekade, string strMonat, string strJahr4, int[] vSorti, bool bDispoErweitern, bool bIgnoreDruckdat, string strOrderTyp, string strAuftragsNummer, string strAuftragsDatum)
		{
			if (!istGueltig() || vSorti == null)
				return -1;
			string strFilNr = Saetze.FilialNr(strBestFil);
			if (strFilNr == null)
				return -2;
			int iMonat, iJahr;
			string strDek = DekadeFeld(strDekade);
			if (!int.TryParse(strMonat, out iMonat) || iMonat < 1 || iMonat > 12 || !int.TryParse(strJahr4, out iJahr) || iJahr < 1000 || strDek.Length != 1)
				return -2;
			DBSatz satz = Dispos("").Find(s => DBSatz.GleicheNr(s.GetTrim("filiale", false), strBestFil)
				&& s.GetTrim("dekade", false) == strDek && s.GetInt("monat", false) == iMonat && s.GetInt("jahr", false) == iJahr
				&& (bIgnoreDruckdat || s.GetDatum("druckdat", false) == DateTime.MinValue)
				&& (string.IsNullOrEmpty(strAuftragsNummer) || s.GetTrim("auf_nr", false) == strAuftragsNummer.Trim()));
			bool bNeu = satz == null;
			if (bNeu)
			{
				satz = new DBSatz("artbest");
				satz.Set("iartnr", IArtNr, false);
				satz.Set("filiale", strFilNr, false);
				satz.Set("dekade", strDek, false);
				satz.Set("monat", iMonat.ToString("D2"), false);
				satz.Set("jahr", iJahr.ToString("D4"), false);
				satz.Set("auf_nrint", Saetze.NaechsteNr("artbest", "auf_nrint"), false);
				satz.Set("erf_datum", DateTime.Today, false);
			}
			int[] vAlt = Mengen(satz);
			int iSumme = 0;
			for (int i = 0; i < vSorti.Length; i++)
			{
				int iNeu = (bDispoErweitern && i < vAlt.Length ? vAlt[i] : 0) + vSorti[i];
				iSumme += vSorti[i];
				satz.Set("begr" + (i + 1), iNeu, false);
			}
			satz.Set("vormerk", strVormFil ?? "", false);
			if (!string.IsNullOrEmpty(strOrderTyp))
				satz.Set("ordertyp", strOrderTyp, false);
			if (!string.IsNullOrEmpty(strAuftragsNummer))
				satz.Set("auf_nr", strAuftragsNummer, false);
			if (Saetze.Datum(strAuftragsDatum) != DateTime.MinValue)
				satz.Set("auf_datum", Saetze.Datum(strAuftragsDatum), false);
			bool bOK = bNeu ? satz.Einfuegen() : satz.Schreibe();
			return bOK ? iSumme : -3;
		}

		/// <summary>
		/// The article's dispositions (of the client's branches when one is given), oldest period
		/// first. Mode 1 is a disposition open for everyone, mode 2 one earmarked (VORMERK) for a
		/// branch; only mode 1 counts as available.
		/// </summary>
		public unsafe MiroRo.Disposition.DIS_Disposition.SDIS_Disposition[] getDispoArray(string strMandant)
		{
			if (!istGueltig())
				return new SDIS_Disposition[0];
			List<SDIS_Disposition> l = new List<SDIS_Disposition>();
			List<string> dispoPreise = null;
			foreach (DBSatz s in Dispos(strMandant))
			{
				SDIS_Disposition d = new SDIS_Disposition();
				d.strVorFil = s.GetTrim("vormerk", false);
				d.bVormerk = d.strVorFil != "";
				d.iMode = d.bVormerk ? 2 : 1;
				d.strBestFil = s.GetTrim("filiale", false);
				d.strDekade = Dekade(s.GetTrim("dekade", false));
				d.strMonat = s.GetTrim("monat", false);
				d.strJahr = s.GetTrim("jahr", false);
				d.lFuerSaison = s.GetInt("fuersais", false);
				d.vBest = Mengen(s);
				d.iSumme = Saetze.Summe(d.vBest);
				d.vVerfuegBest = d.bVormerk ? new int[d.vBest.Length] : (int[])d.vBest.Clone();
				d.dtErfassungsdatum = s.GetDatum("erf_datum", false);
				d.dtAuftragsdatum = s.GetDatum("auf_datum", false);
				d.strAuftragsnummer = s.GetTrim("auf_nr", false);
				d.strMahnung = s.GetTrim("mahnung", false);
				d.bGemahnt = d.strMahnung != "";
				d.dtDruckdatum = s.GetDatum("druckdat", false);
				d.strAuftragsnummerLief = s.GetTrim("auf_nrlief", false);
				d.strFestSortiRefNr = s.GetTrim("fsortiref", false);
				d.strLieferant = s.GetTrim("lieferant", false);
				d.strAuftragsnummerIntern = s.GetTrim("auf_nrint", false);
				if (dispoPreise == null)
					dispoPreise = DispoPreise();
				d.bDispoPreis = dispoPreise.Contains(IArtNr.Trim() + "|" + d.strAuftragsnummerIntern);
				l.Add(d);
			}
			return l.ToArray();
		}

		/// <summary>
		/// The article and internal order numbers that have prices of their own in DISPPREI.
		/// </summary>
		private static List<string> DispoPreise()
		{
			List<string> l = new List<string>();
			try
			{
				foreach (DBSatz s in Saetze.Alle("dispprei", null))
					l.Add(s.GetTrim("iartnr", false) + "|" + s.GetTrim("auf_nrint", false));
			}
			catch (ApplicationException)
			{
				// no DISPPREI: no disposition has prices of its own
			}
			return l;
		}

		/// <summary>
		/// Writes the dispositions entered on or after strDatum (yyyyMMdd) to the export file as
		/// lines "internal order number;order number;branch;article;article number;year;month;
		/// period;size;quantity;supplier" (one per size with a quantity). 1 written, 0 nothing to
		/// write, -1 no file named, -2 the tables could not be read, -3 the file could not be
		/// written.
		/// </summary>
		public unsafe static int erzeugeSAPDispoDaten(string strDatum, string Server_DateiExportSAPDispo)
		{
			if (string.IsNullOrEmpty(Server_DateiExportSAPDispo))
				return -1;
			DateTime dtAb = Saetze.Datum(strDatum);
			StringBuilder sb = new StringBuilder();
			try
			{
				Dictionary<string, string> artikelNr = ArtikelNummern();
				foreach (DBSatz s in Saetze.Alle("artbest", x => x.GetDatum("erf_datum", false) >= dtAb))
				{
					int[] vi = Mengen(s);
					string strIArtNr = s.GetTrim("iartnr", false);
					string strArtNr;
					artikelNr.TryGetValue(strIArtNr, out strArtNr);
					for (int i = 0; i < vi.Length; i++)
						if (vi[i] != 0)
							sb.Append(string.Join(";", new[] { s.GetTrim("auf_nrint", false), s.GetTrim("auf_nr", false), s.GetTrim("filiale", false), strIArtNr, strArtNr ?? "",
								s.GetTrim("jahr", false), s.GetTrim("monat", false), Dekade(s.GetTrim("dekade", false)), (i + 1).ToString("D2"), vi[i].ToString(CultureInfo.InvariantCulture), s.GetTrim("lieferant", false) })).Append("\r\n");
				}
			}
			catch (ApplicationException)
			{
				return -2;
			}
			return SchreibeExport(Server_DateiExportSAPDispo, sb.ToString());
		}

		/// <summary>
		/// Article number by internal number, from ARTIKEL.
		/// </summary>
		internal static Dictionary<string, string> ArtikelNummern()
		{
			Dictionary<string, string> d = new Dictionary<string, string>();
			foreach (DBSatz s in Saetze.Alle("artikel", null))
				d[s.GetTrim("iartnr", false)] = s.GetTrim("artikel_nr", false);
			return d;
		}

		internal static int SchreibeExport(string strDatei, string strText)
		{
			if (strText.Length == 0)
				return 0;
			try
			{
				File.WriteAllText(strDatei, strText, Encoding.GetEncoding(1252));
			}
			catch (Exception e) when (e is IOException || e is UnauthorizedAccessException || e is ArgumentException || e is NotSupportedException)
			{
				return -3;
			}
			return 1;
		}
	}
}
