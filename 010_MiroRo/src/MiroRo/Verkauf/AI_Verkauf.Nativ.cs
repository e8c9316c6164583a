using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace MiroRo.Verkauf
{
	/// <summary>
	/// A sale is one piece in VERKAUF: ID, IARTNR, GROESSE, JAHR/MONAT/TAG, ZEIT (HH:MM), FILIALE,
	/// VERKAUFER, KUND_NR, the prices (PREIS paid, ORG_PREIS target, VKAKTIV active, RABATT their
	/// discounts) and the till data (KASSE, BELEGNR, POS ...). The native object is a Beleg.
	/// </summary>
	partial class AI_Verkauf
	{
		internal unsafe DBSatz Satz => Nativ.Objekt<Beleg>(this.m_pVerkauf)?.Satz;

		public unsafe void kbr()
		{
			Nativ.Freigeben(this.m_pVerkauf);
			this.m_pVerkauf = null;
		}

		public unsafe AI_Verkauf()
		{
			this.m_pVerkauf = Nativ.Zeiger<CAI_Verkauf>(new Beleg(new DBSatz("verkauf")));
		}

		/// <summary>
		/// The sale with this record number.
		/// </summary>
		public unsafe AI_Verkauf(int iVerkaufNr)
		{
			this.m_pVerkauf = Nativ.Zeiger<CAI_Verkauf>(new Beleg(Saetze.Nr("verkauf", iVerkaufNr) ?? new DBSatz("verkauf")));
		}

		/// <summary>
		/// The sale with this number (ID).
		/// </summary>
		public unsafe AI_Verkauf(long lVkId)
		{
			DBSatz satz = lVkId > 0 ? DBSatz.Finde("verkauf", s => DBSatz.GleicheNr(s.GetTrim("id", false), lVkId.ToString(CultureInfo.InvariantCulture))) : null;
			this.m_pVerkauf = Nativ.Zeiger<CAI_Verkauf>(new Beleg(satz ?? new DBSatz("verkauf")));
		}

		/// <summary>
		/// A new sale of one piece of the article's size iGGPos at the branch on the day (yyyyMMdd
		/// or dd.MM.yyyy; the time is now), not yet carried out.
		/// </summary>
		public unsafe AI_Verkauf(string strDatum, string strFiliale, MiroRo.Artikel.AI_Artikel Artikel, int iGGPos, double dVKPreis, string strPersonalnummer)
		{
			DateTime dt = Saetze.Datum(strDatum);
			DBSatz satz = new DBSatz("verkauf");
			Fuelle(satz, Artikel.getIArtNr(), iGGPos, dt == DateTime.MinValue ? DateTime.MinValue : dt.Add(DateTime.Now.TimeOfDay), strFiliale, dVKPreis, dVKPreis, dVKPreis, strPersonalnummer, "", 0);
			this.m_pVerkauf = Nativ.Zeiger<CAI_Verkauf>(new Beleg(satz));
		}

		/// <summary>
		/// The fields a sale and a return share.
		/// </summary>
		internal static void Fuelle(DBSatz satz, string strIArtNr, int iGroesse, DateTime dt, string strFiliale, double dPreis, double dSoll, double dAktiv, string strPersNr, string strKundNr, double dRabatt)
		{
			satz.Set("iartnr", (strIArtNr ?? "").Trim(), false);
			satz.Set("groesse", iGroesse.ToString("D2"), false);
			if (dt != DateTime.MinValue)
			{
				satz.Set("jahr", dt.Year.ToString("D4"), false);
				satz.Set("monat", dt.Month.ToString("D2"), false);
				satz.Set("tag", dt.Day.ToString("D2"), false);
				satz.Set("zeit", dt.ToString("HH:mm", CultureInfo.InvariantCulture), false);
			}
			satz.Set("filiale", Saetze.FilialNr(strFiliale) ?? (strFiliale ?? "").Trim(), false);
			satz.Set("preis", dPreis, false);
			satz.Set("mpreis", dPreis, false);
			satz.Set("org_preis", dSoll, false);
			satz.Set("vkaktiv", dAktiv, false);
			satz.Set("rabatt", dRabatt, false);
			satz.Set("verkaufer", (strPersNr ?? "").Trim(), false);
			satz.Set("kund_nr", (strKundNr ?? "").Trim(), false);
		}

		/// <summary>
		/// The record numbers of the sales matching every criterion given ("0", "", 0 or no date
		/// leave a criterion out); null when none matches.
		/// </summary>
		public unsafe static int[] sucheVerkauf(string strIArtNr, int iGr, string strFil, System.DateTime dtDatum, string strKundNr, string strPersonal, double dPreis, bool bRefresh)
		{
			bool Gesetzt(string s) => !string.IsNullOrEmpty(s) && s.Trim() != "0" && s.Trim() != "";
			List<DBSatz> l = Saetze.Alle("verkauf", s => (!Gesetzt(strIArtNr) || DBSatz.GleicheNr(s.GetTrim("iartnr", false), strIArtNr))
				&& (iGr == 0 || s.GetInt("groesse", false) == iGr)
				&& (!Gesetzt(strFil) || DBSatz.GleicheNr(s.GetTrim("filiale", false), strFil))
				&& (dtDatum == DateTime.MinValue || Datum(s) == dtDatum.Date)
				&& (!Gesetzt(strKundNr) || DBSatz.GleicheNr(s.GetTrim("kund_nr", false), strKundNr))
				&& (!Gesetzt(strPersonal) || DBSatz.GleicheNr(s.GetTrim("verkaufer", false), strPersonal))
				&& (dPreis == 0 || Math.Abs(s.GetDouble("preis", false) - dPreis) < 0.005));
			if (l.Count == 0)
				return null;
			return l.ConvertAll(s => s.SatzNr).ToArray();
		}

		internal static DateTime Datum(DBSatz s)
		{
			int iJahr = s.GetInt("jahr", false), iMonat = s.GetInt("monat", false), iTag = s.GetInt("tag", false);
			return iJahr >= 1 && iMonat >= 1 && iMonat <= 12 && iTag >= 1 && iTag <= DateTime.DaysInMonth(iJahr, iMonat) ? new DateTime(iJahr, iMonat, iTag) : DateTime.MinValue;
		}

		internal static DateTime DatumZeit(DBSatz s)
		{
			DateTime dt = Datum(s), dtZeit;
			if (dt != DateTime.MinValue && DateTime.TryParseExact(s.GetTrim("zeit", false), new[] { "HH:mm", "HHmm", "HH:mm:ss" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out dtZeit))
				dt = dt.Add(dtZeit.TimeOfDay);
			return dt;
		}

		private unsafe bool Setze(string strFeld, object wert, bool bWrite) => Satz != null && Satz.Set(strFeld, wert, bWrite);

		public unsafe bool setKasse(string strKasse, bool bWrite) => Setze("kasse", (strKasse ?? "").Trim(), bWrite);
		public unsafe bool setRedGPos(string strRedG, bool bWrite) => Setze("redgpos", (strRedG ?? "").Trim(), bWrite);
		public unsafe bool setRedGVorg(string strRedG, bool bWrite) => Setze("redgvorg", (strRedG ?? "").Trim(), bWrite);
		public unsafe bool setKlauserUrsprungsfiliale(string strKlauserUrsprungsfiliale, bool bWrite) => Setze("alt_fil1", (strKlauserUrsprungsfiliale ?? "").Trim(), bWrite);
		public unsafe void setMeltatroUrsprungsfiliale(string m_strAlternativFiliale1) => Setze("alt_fil1", (m_strAlternativFiliale1 ?? "").Trim(), true);
		public unsafe bool setKundenNr(string strKundNr) => Setze("kund_nr", (strKundNr ?? "").Trim(), true);
		public unsafe System.DateTime getDatumZeit() => Satz == null ? DateTime.MinValue : DatumZeit(Satz);
		public unsafe System.DateTime getDatum() => Satz == null ? DateTime.MinValue : Datum(Satz);

		/// <summary>
		/// The kind of discount the system itself grants (the promotion: target price minus
		/// active price), as the till booking writes it for a sale.
		/// </summary>
		public unsafe static string RABATT_ART_HIS => s_strRABATT_ART_HIS ?? (s_strRABATT_ART_HIS = "01");

		/// <summary>
		/// Makes, books and returns the number (ID) of the sale described; "" when it cannot be
		/// carried out (unknown branch, no article or size).
		/// </summary>
		public unsafe string durchfuehren(MiroRo.Verkauf.AI_Verkauf.VERKAUF Verkauf1)
		{
			double dRabatt = 0;
			if (Verkauf1.m_vRabatte != null)
				foreach (VERKAUF_RABATT r in Verkauf1.m_vRabatte)
					dRabatt += r.m_dRabatt;
			DBSatz satz = new DBSatz("verkauf");
			Fuelle(satz, Verkauf1.m_strIArtNr, Verkauf1.m_iGrosseInGG, Verkauf1.m_dtDatumZeit, Verkauf1.m_strFiliale, Verkauf1.m_dPreis, Verkauf1.m_dSollPreis, Verkauf1.m_dAktivPreis, Verkauf1.m_strPersNr, Verkauf1.m_strKundNr, dRabatt);
			kbr();
			this.m_pVerkauf = Nativ.Zeiger<CAI_Verkauf>(new Beleg(satz));
			if (!durchfuehren() || !anlegen(true))
				return string.Empty;
			return satz.GetTrim("id", false);
		}
	}
}
