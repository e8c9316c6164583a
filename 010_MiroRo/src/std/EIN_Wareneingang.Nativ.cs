using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using MiroRo.Disposition;

namespace MiroRo.Wareneingang
{
	/// <summary>
	/// Goods receipts: a receipt is a record of ART_EING (IARTNR, FILIALE, JAHR/MONAT/TAG,
	/// EING_ZEIT, AUF_NR, LIEF_NR, the received quantity of size n in BGRn, REF_ID its number, and
	/// the disposition it was booked on in DJAHR/DMONAT/DDEK); it raises the branch's stock
	/// (ARTDAT) and, booked on dispositions (ARTBEST), takes their open quantities off.
	/// </summary>
	partial class EIN_Wareneingang
	{
		public unsafe void kbx()
		{
			Nativ.Freigeben(this.m_pWareneingang);
			this.m_pWareneingang = null;
		}

		public unsafe bool istGueltig() => this.m_pWareneingang != null;

		/// <summary>
		/// The receipt of an MDE scan (strDatum yyyyMMdd, strNummer the delivery number it
		/// carries), booked on the branch's open dispositions, oldest first; a disposition whose
		/// period ended more than WE_TageUeberschreitungLT days (when above 0) before the receipt is
		/// passed over. strLS gets the numbers of the receipts written.
		/// </summary>
		public unsafe static int schreibeCydetecMDEWareneingang(string strARTIKELNR, string m_strFiliale, string m_strDatum, string m_strNummer, int[] aiMengen, out string[] strLS, int WE_TageUeberschreitungLT)
		{
			return BucheEingang(strARTIKELNR, m_strFiliale, m_strDatum, aiMengen, out strLS, "", m_strNummer, true, WE_TageUeberschreitungLT);
		}

		/// <summary>
		/// The receipt of the central goods-in (strDatumZeit yyyyMMdd followed by HHmm), for the
		/// order strAuftragNr with the delivery note strLieferscheinNr; with strMitDispo "1" it is
		/// booked on the branch's dispositions of that order (all of them without an order
		/// number), as schreibeCydetecMDEWareneingang does. What the remaining arguments change
		/// (customer order number, price and season takeover, over-delivery mode, the flags)
		/// nothing shows; they are not read.
		/// </summary>
		public unsafe static int schreibeWareneingangZentral(string strARTIKELNR, string m_strFiliale, string strDatumZeit, int[] aiMengen, out string[] strLS, string str5, string m_strAuftragsNrKunde, string strAUFTRAGNR, bool b8, bool b9, string m_strLieferscheinNr, string str11, string str12, string str13, string strMitDispo, string strTageUeberschreitungLT, string strDispopreisArtikel, string strNurSaisonAendern, string strModusUeberlieferung, bool b19)
		{
			int iTage;
			int.TryParse(strTageUeberschreitungLT, out iTage);
			return BucheEingang(strARTIKELNR, m_strFiliale, strDatumZeit, aiMengen, out strLS, strAUFTRAGNR ?? "", m_strLieferscheinNr ?? "", strMitDispo == "1", iTage);
		}

		/// <summary>
		/// Books the receipt. Returns the number of receipts written, 0 when there is no quantity,
		/// -1 for an unknown article, -2 for an unknown branch or date, -3 when a table could not
		/// be written.
		/// </summary>
		private static int BucheEingang(string strIArtNr, string strFiliale, string strDatumZeit, int[] aiMengen, out string[] strLS, string strAufNr, string strLiefNr, bool bMitDispo, int iTage)
		{
			strLS = new string[0];
			DBSatz artikel = DBSatz.Finde("artikel", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr));
			if (artikel == null)
				return -1;
			string strFil = Saetze.FilialNr(strFiliale);
			DateTime dt = Saetze.Datum(strDatumZeit);
			if (strFil == null || dt == DateTime.MinValue)
				return -2;
			if (aiMengen == null || Saetze.Summe(aiMengen) <= 0)
				return 0;
			strIArtNr = artikel.GetTrim("iartnr", false);
			string strZeit = (strDatumZeit ?? "").Trim().Length >= 12 ? strDatumZeit.Trim().Substring(8, 4) : DateTime.Now.ToString("HHmm");
			int[] viRest = (int[])aiMengen.Clone();
			List<string> ls = new List<string>();
			if (bMitDispo)
			{
				List<DBSatz> dispos = Saetze.Alle("artbest", s => DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr) && DBSatz.GleicheNr(s.GetTrim("filiale", false), strFil)
					&& (strAufNr.Trim() == "" || s.GetTrim("auf_nr", false) == strAufNr.Trim())
					&& (iTage <= 0 || DIS_Disposition.TerminEnde(s).AddDays(iTage) >= dt));
				dispos.Sort((x, y) => DIS_Disposition.Termin(x).CompareTo(DIS_Disposition.Termin(y)));
				foreach (DBSatz dispo in dispos)
				{
					int[] viDispo = DIS_Disposition.Mengen(dispo);
					int[] viHier = new int[viRest.Length];
					int iOffen = 0;
					for (int i = 0; i < viRest.Length && i < viDispo.Length; i++)
					{
						viHier[i] = Math.Max(0, Math.Min(viRest[i], viDispo[i]));
						viRest[i] -= viHier[i];
						if (viHier[i] != 0)
							dispo.Set("begr" + (i + 1), viDispo[i] - viHier[i], false);
						iOffen += viDispo[i] - viHier[i];
					}
					if (Saetze.Summe(viHier) == 0)
						continue;
					if (!(iOffen == 0 ? dispo.Loesche() : dispo.Schreibe()))
						return -3;
					string strRef = SchreibeEingang(strIArtNr, strFil, dt, strZeit, viHier, dispo.GetTrim("auf_nr", false), strLiefNr, dispo);
					if (strRef == null)
						return -3;
					ls.Add(strRef);
				}
			}
			if (Saetze.Summe(viRest) > 0)
			{
				string strRef = SchreibeEingang(strIArtNr, strFil, dt, strZeit, viRest, strAufNr, strLiefNr, null);
				if (strRef == null)
					return -3;
				ls.Add(strRef);
			}
			if (!Bestand.Buche(strIArtNr, strFil, aiMengen))
				return -3;
			strLS = ls.ToArray();
			return strLS.Length;
		}

		private static string SchreibeEingang(string strIArtNr, string strFil, DateTime dt, string strZeit, int[] viMengen, string strAufNr, string strLiefNr, DBSatz dispo)
		{
			DBSatz satz = new DBSatz("art_eing");
			string strRef = Saetze.NaechsteNr("art_eing", "ref_id");
			satz.Set("ref_id", strRef, false);
			satz.Set("iartnr", strIArtNr, false);
			satz.Set("filiale", strFil, false);
			satz.Set("jahr", dt.Year.ToString("D4"), false);
			satz.Set("monat", dt.Month.ToString("D2"), false);
			satz.Set("tag", dt.Day.ToString("D2"), false);
			satz.Set("eing_zeit", strZeit, false);
			satz.Set("eing_user", ((HisUsr.USR_User)HisUsr.USR_HisMandant.Exemplar()).GetId().ToString("D4"), false);
			satz.Set("auf_nr", strAufNr ?? "", false);
			satz.Set("lief_nr", strLiefNr ?? "", false);
			if (dispo != null)
			{
				satz.Set("ddek", dispo.GetTrim("dekade", false), false);
				satz.Set("dmonat", dispo.GetTrim("monat", false), false);
				satz.Set("djahr", dispo.GetTrim("jahr", false), false);
				satz.Set("lieferant", dispo.GetTrim("lieferant", false), false);
				satz.Set("ordertyp", dispo.GetTrim("ordertyp", false), false);
			}
			for (int i = 0; i < viMengen.Length; i++)
				if (viMengen[i] != 0)
					satz.Set("bgr" + (i + 1), viMengen[i], false);
			return satz.Einfuegen() ? strRef : null;
		}

		/// <summary>
		/// Writes the receipts of the days from strDatum (yyyyMMdd) on to the export file as lines
		/// "receipt;order number;delivery note;branch;article;article number;date;size;quantity;
		/// supplier" (one per size received). 1 written, 0 nothing to write, -1 no file named, -2
		/// the tables could not be read, -3 the file could not be written.
		/// </summary>
		public unsafe static int erzeugeSAPWEDaten(string strDatum, string Server_DateiExportSAPWE)
		{
			if (string.IsNullOrEmpty(Server_DateiExportSAPWE))
				return -1;
			string strAb = Saetze.Datum(strDatum).ToString("yyyyMMdd", CultureInfo.InvariantCulture);
			StringBuilder sb = new StringBuilder();
			try
			{
				Dictionary<string, string> artikelNr = DIS_Disposition.ArtikelNummern();
				foreach (DBSatz s in Saetze.Alle("art_eing", x => string.CompareOrdinal(Tag(x), strAb) >= 0 && x.GetDatum("storno", false) == DateTime.MinValue))
				{
					string strIArtNr = s.GetTrim("iartnr", false);
					string strArtNr;
					artikelNr.TryGetValue(strIArtNr, out strArtNr);
					for (int i = 1; s.GetStr("bgr" + i, false) != ""; i++)
						if (s.GetInt("bgr" + i, false) != 0)
							sb.Append(string.Join(";", new[] { s.GetTrim("ref_id", false), s.GetTrim("auf_nr", false), s.GetTrim("lief_nr", false), s.GetTrim("filiale", false),
								strIArtNr, strArtNr ?? "", Tag(s), i.ToString("D2"), s.GetInt("bgr" + i, false).ToString(CultureInfo.InvariantCulture), s.GetTrim("lieferant", false) })).Append("\r\n");
				}
			}
			catch (ApplicationException)
			{
				return -2;
			}
			return DIS_Disposition.SchreibeExport(Server_DateiExportSAPWE, sb.ToString());
		}

		private static string Tag(DBSatz s) => s.GetTrim("jahr", false).PadLeft(4, '0') + s.GetTrim("monat", false).PadLeft(2, '0') + s.GetTrim("tag", false).PadLeft(2, '0');
	}
}
